/*
 * A PictureBox that paints its content scaled by a zoom factor. ZoomIn and ZoomOut change the
 * factor in steps of 0.5, clamp it to the range 1 to 20, and invalidate to force a repaint.
 */
using System.Drawing;
using System.Windows.Forms;

namespace PixelAdsBuilder
{
    public class PictureBoxEx : PictureBox
    {
        /// <summary>
        /// Zoom factor starting at 1 (no zoom); the 0.5 steps keep it on values such as 1, 1.5 and
        /// 2 up to 20.
        /// </summary>
        private float _pgsc = 1f;

        public void ZoomIn()
        {
            _pgsc += 0.5f;
            if (_pgsc > 20f)
                _pgsc = 20f;
            this.Invalidate();
        }

        public void ZoomOut()
        {
            _pgsc -= 0.5f;
            if (_pgsc < 1f)
                _pgsc = 1f;
            this.Invalidate();
        }

        public bool CanZoomIn()
        {
            // At 20, adding 0.5 gives 20.5, so this reports false and a menu can disable zooming
            // in.
            if (_pgsc + 0.5f > 20f)
                return false;
            return true;
        }

        public bool CanZoomOut()
        {
            if (_pgsc - 0.5f < 1f)
                return false;
            return true;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Pixel units with a scale transform make the scale a plain multiplier, so 2.5 draws
            // each image pixel 2.5 screen pixels wide.
            e.Graphics.PageUnit = GraphicsUnit.Pixel;
            e.Graphics.ScaleTransform(_pgsc, _pgsc);
            base.OnPaint(e);
        }
    }
}
