Partial Class BlinkingLabel
    Inherits System.Windows.Forms.UserControl

#Region "Dispose Method"

    ''' <summary>
    ''' Dispose the component and all of its sub-components.
    ''' </summary>
    ''' <param name="disposing">
    ''' A Boolean value that determines whether the managed resources should be disposed of.
    ''' </param>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (m_Components Is Nothing) Then
                m_Components.Dispose()
            End If
            m_Timer.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Component Designer Generated Code"

    ''' <summary>
    ''' Container that stores sub-components.
    ''' </summary>
    Private m_Components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method in the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.Name = "UWorning"
        Me.Size = New System.Drawing.Size(150, 24)
    End Sub

#End Region

End Class
