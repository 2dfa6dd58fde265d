/*
 * Draws a captcha bitmap for a code string. GetBitmap measures the text, sizes the final bitmap,
 * and passes its Graphics and bitmap to one of three drawing routines chosen by ImageTypes. Each
 * routine clears to the background colour, draws noise and text, and ends with a one-pixel border.
 * GetBitmap disposes the Graphics and font; the caller owns and must dispose the returned bitmap.
 */
using System;
using System.Drawing; 
using System.Drawing.Drawing2D;

namespace melnotix.AutoAuthCode
{
    /// <summary>
    /// 提供图片
    /// </summary>
    internal class BitmapProvide
    {
        /// <summary>
        /// 获取图片
        /// </summary>
        /// <param name="imageType">类型</param>
        /// <param name="codeText">认证码</param>
        /// <param name="imgStyle">样式</param>
        /// <returns>图片的位图</returns>
        internal static Bitmap GetBitmap(ImageTypes imageType, string codeText, ImageStyle imgStyle)
        {
            //创建 自定义的字体
            Font font = new Font("Verdana", imgStyle.TextFontSize, FontStyle.Bold|FontStyle.Italic, GraphicsUnit.Pixel);
            //获取默认 的位图大小
            Bitmap image = new Bitmap(50, 22);
            // This 50x22 bitmap only supplies a Graphics for MeasureString; its size does not
            // limit the measured result.
            Graphics g = Graphics.FromImage(image);
            //对默认 的位图进行测量
            SizeF codeSize = g.MeasureString(codeText, font);
            //如果默认位图偏小就按照用户制定的位图的大小，否则就按照计算出来的大小。
            SizeF imgSize = new SizeF(
                codeSize.Width > imgStyle.ImgSize.Width ? codeSize.Width : imgStyle.ImgSize.Width,
                codeSize.Height > imgStyle.ImgSize.Height ? codeSize.Height : imgStyle.ImgSize.Height);

            // imgSize is known, so the measuring surfaces are released. For example, text
            // measuring 120x25 against a style size of 100x30 gives a 120x30 image.
            g.Dispose();
            image.Dispose();
            //按照计算处理的大小绘制图片的 
            image = new Bitmap((int)imgSize.Width, (int)imgSize.Height);
            g = Graphics.FromImage(image);
            g.SmoothingMode = SmoothingMode.HighQuality; //使绘图质量最高，即消除锯齿
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
            // An imageType with no matching case leaves the new bitmap undrawn, and it is returned
            // as is.
            switch (imageType)
            {
                case ImageTypes.SimpleNoisePoint: DrawNoisePoint(ref g, ref image, font, codeText, imgStyle); break;
                case ImageTypes.SimpleNoiseLine: DrawNoiseLine(ref g, ref image, font, codeText, imgStyle); break;
                case ImageTypes.GridBackground: DrawGrid(ref g, ref image, font, codeText, imgStyle); break;
            }
            // Only the Graphics and font are released here, because the bitmap is the return
            // value.
            g.Dispose();
            font.Dispose();
            return image;
        }

        #region 方式实现
        /// <summary>
        /// Draws 25 random lines under the text, then the centred text, then 80 random pixels
        /// written straight onto the bitmap over the text.
        /// </summary>
        private static void DrawNoisePoint(ref Graphics g, ref Bitmap image, Font font, string codeText, ImageStyle imgStyle)
        { 
            SizeF codeSize = g.MeasureString(codeText, font);
            //用于产生随机数
            Random r = new Random();
            // Clear overwrites the whole surface, so it must run before any other drawing.
            g.Clear(imgStyle.ImgBgColor); 
            //绘制干扰线
            for (int i = 0; i < 25; i++)
            {
                //获取随机生成的坐标
                int x1 = r.Next(image.Width);
                int x2 = r.Next(image.Width);
                int y1 = r.Next(image.Height);
                int y2 = r.Next(image.Height);
                using (Pen pen = new Pen(imgStyle.ImgNoiseColor)) g.DrawLine(pen, x1, y1, x2, y2);
            }
            //绘制字符
            LinearGradientBrush brush = new LinearGradientBrush(
                new Rectangle(0, 0, (int)codeSize.Width, (int)codeSize.Height),
                imgStyle.TextColor1, imgStyle.TextColor2, 1.2f, true);
            // Centres the text. With an image 100 wide and text 60 wide, x is 20.
            g.DrawString(codeText, font, brush, (image.Width - codeSize.Width) / 2, (image.Height - codeSize.Height) / 2);
            //绘制随机颜色的噪点
            for (int i = 0; i < 80; i++)
            {
                int x = r.Next(image.Width);
                int y = r.Next(image.Height);
                // The random int is used as packed ARGB. Next() is non-negative, so the alpha byte
                // ranges from 0 to 127 and the pixels are partly transparent.
                image.SetPixel(x, y, Color.FromArgb(r.Next()));
            }
            //绘制图片的边框
            g.DrawRectangle(new Pen(imgStyle.ImgBorderColor), 0, 0, image.Width - 1, image.Height - 1);
        }
        /// <summary>
        /// Draws the text first, then one Bezier curve in the noise colour across it.
        /// </summary>
        internal static void DrawNoiseLine(ref Graphics g, ref Bitmap image, Font font, string codeText, ImageStyle imgStyle)
        {
            SizeF codeSize = g.MeasureString(codeText, font);
            //用于产生随机数
            Random r = new Random();
            g.Clear(imgStyle.ImgBgColor);
            //绘制字符文字 
            LinearGradientBrush brush = new LinearGradientBrush(
                new Rectangle(0, 0, image.Width, image.Height),
                imgStyle.TextColor1, imgStyle.TextColor2, 1.2f, true);
            g.DrawString(codeText, font, brush, (image.Width - codeSize.Width) / 2, (image.Height - codeSize.Height) / 2);
            //绘制一条曲线
            int h = image.Height / 4;
            // The x coordinates fall in separate bands. For a width of 100, they are [0,12),
            // [25,50), [50,75) and [84,100), so the curve runs left to right.
            int x1 = r.Next(0, image.Width / 8);
            int x2 = r.Next(image.Width / 4, image.Width / 4 * 2);
            int x3 = r.Next(image.Width / 4 * 2, image.Width / 4 * 3);
            int x4 = r.Next(image.Width / 8 * 7, image.Width);
            // The end points stay in the middle half of the height. For a height of 30, h is 7 and
            // y1 and y4 lie in [7,21).
            int y1 = r.Next(h, h * 3);
            int y2 = r.Next(0, h * 4);
            int y3 = r.Next(0, h * 4);
            int y4 = r.Next(h, h * 3);
            // The pen width grows with the font size: size 20 gives 3, and size 9 gives 1.
            int lineWidth = (imgStyle.TextFontSize / 10) + 1;
            g.DrawBezier(new Pen(imgStyle.ImgNoiseColor, lineWidth), x1, y1, x2, y2, x3, y3, x4, y4);
            //绘制图片的边框
            g.DrawRectangle(new Pen(imgStyle.ImgBorderColor), 0, 0, image.Width - 1, image.Height - 1);
        }
        /// <summary>
        /// Draws a grid of 1-pixel lines, then each character separately with a random scale,
        /// height and rotation. Characters overlap because x advances by only 70% of the scaled
        /// width.
        /// </summary>
        private static void DrawGrid(ref Graphics g, ref Bitmap image, Font font, string  codeText, ImageStyle imgStyle)
        { 
            //获取文字占用图片的大小
            SizeF codeSize = g.MeasureString(codeText, font);
            //用于产生随机数
            Random r = new Random();
            g.Clear(imgStyle.ImgBgColor);
            //绘制干扰线 
            Pen pen = new Pen(imgStyle.ImgNoiseColor, 1);
            //绘制竖线
            for (int i = 0; i <  image.Width; i=i+2)
            {
                // Lines go at odd offsets 1, 3, 5…, so every even column keeps the background
                // colour.
                g.DrawLine(pen,i+1, 0,  i+1, image.Height);
            }
            //绘制横线
            for (int i = 0; i < image.Height;i=i+2)
            {
                g.DrawLine(pen, 0, i+1, image.Width,  i+1);
            }
            // Grid text uses only TextColor1, with no gradient.
            SolidBrush brush = new SolidBrush(imgStyle.TextColor1);

            //在一定范围内的随机位置、随机大小、随机旋转度来绘制每一个字符。
            int x = (int)((image.Width - codeSize.Width) / 2);

            for (int i = 0; i < codeText.Length; i++)
            {
                //每个字符占用的画布的大小
                SizeF charSize = g.MeasureString(codeText[i].ToString(), font);

                //随机对 每个字 进行放缩 
                float scaleX = r.Next(800, 1000) / 1000.0f;
                // The horizontal scale is in [0.8,1.0) and the vertical scale is in [0.7,1.0). The
                // scaled size sets both the random y range and the advance.
                float scaleY = r.Next(700, 1000) / 1000.0f;
                charSize.Width *= scaleX;
                charSize.Height *= scaleY;
                //随机设置绘制位置
                int y = r.Next(0, (int)(image.Height - (charSize.Height  ) * 0.7) / 2);
                //随机旋转
                float angle = r.Next(-100, 100)/10;
                 
                // Each transform is prepended, so a glyph is rotated about its own origin, then
                // scaled, then moved to (x,y).
                g.TranslateTransform(x, y);
                g.ScaleTransform(scaleX, scaleY);
                g.RotateTransform(angle); 

                g.DrawString(codeText[i].ToString(), font, brush, 0, 0); 

                // The transforms are reset so the next character's transforms do not stack on this
                // one.
                g.ResetTransform(); 

                // A scaled width of 20 moves x on by 14.
                x += (int)((charSize.Width) * 0.7);
            }
            // The border is drawn last, over the grid and text.
            g.DrawRectangle(new Pen(imgStyle.ImgBorderColor),
                0, 0, image.Width - 1, image.Height - 1);
        }
        #endregion
    }
}
