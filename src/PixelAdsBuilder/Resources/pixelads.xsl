<?xml version="1.0" encoding="UTF-8"?>
<!-- Turns a Pixel Ads map (<name>_map.xml) into a page: the built picture with an image map
     that has one rectangle, link and tooltip for each taken square. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="UTF-8"/>
  <xsl:template match="/pixelads">
    <html>
      <head><title><xsl:value-of select="@mapname"/></title></head>
      <body style="margin:0">
        <img src="{@imagefilename}" usemap="#{@mapname}" border="0" alt=""/>
        <map name="{@mapname}" id="{@mapname}">
          <xsl:for-each select="area">
            <area shape="{@shape}" coords="{@coords}" href="{@href}" title="{@title}" alt="{@title}" target="_top"/>
          </xsl:for-each>
        </map>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
