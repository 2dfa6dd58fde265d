/*
 * Holds the appearance settings for the captcha image, which the control passes to the bitmap
 * drawing: background, noise, border and two text colors, a font size and a pixel size. The class
 * is serializable, and each setting is a plain field with a default. Width and Height read and
 * write the two halves of ImgSize, so setting them changes the same value the ImgSize property
 * exposes.
 */
namespace melnotix.AutoAuthCode
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    /// <summary>
    /// 验证码图像外观
    /// </summary>
    [Serializable]
    public class ImageStyle
    {
        private Color imgBgColor = Color.White;
        /// <summary>
        /// 图片背景色
        /// </summary>
        [Category("外观扩展"),Bindable(false),NotifyParentProperty(true),Localizable(false),DefaultValue("White"),Description("图片背景色")]
        public Color ImgBgColor
        {
            get { return imgBgColor; }
            set { imgBgColor = value; }
        }

        private Color imgNoiseColor = Color.GreenYellow;
        /// <summary>
        /// 图片噪声颜色
        /// </summary>
        [Category("外观扩展"), Bindable(false), NotifyParentProperty(true), Localizable(false), DefaultValue("GreenYellow"), Description("图片噪声颜色")]
        public Color ImgNoiseColor
        {
            get { return imgNoiseColor; }
            set { imgNoiseColor = value; }
        }

        private Color imgBorderColor = Color.DeepSkyBlue;
        /// <summary>
        /// 图片边框颜色
        /// </summary>
        [Category("外观扩展"), Bindable(false), NotifyParentProperty(true), Localizable(false), DefaultValue("DeepSkyBlue"), Description("图片边框颜色")]
        public Color ImgBorderColor
        {
            get { return imgBorderColor; }
            set { imgBorderColor = value; }
        }

        private Color textColor1 = Color.DeepSkyBlue;
        /// <summary>
        /// 第一个文本颜色
        /// </summary>
        [Category("外观扩展"), Bindable(false), NotifyParentProperty(true), Localizable(false), DefaultValue("DeepSkyBlue"), Description("文本颜色1")]
        public Color TextColor1
        {
            get { return textColor1; }
            set { textColor1 = value; }
        }

        private Color textColor2 = Color.BlueViolet;
        /// <summary>
        /// 第二个文本颜色(如果验证码字符为单色则无作用)
        /// </summary>
        [Category("外观扩展"), Bindable(false), NotifyParentProperty(true), Localizable(false), DefaultValue("BlueViolet"), Description("文本颜色2(如果文本为单色则无效)")]
        public Color TextColor2
        {
            get { return textColor2; }
            set { textColor2 = value; }
        }

        /// <summary>
        /// The default of 17 matches the DefaultValue attribute, so the designer treats 17 as
        /// unchanged.
        /// </summary>
        private int textFontSize = 17;
        /// <summary>
        /// 文本字体大小,如果大于图像大小,则使用文本字体大小来计算图像大小
        /// </summary>
        [Category("外观扩展"), Bindable(false), NotifyParentProperty(true), Localizable(false), DefaultValue(17), Description("文本大小,以磅值为单位,验证码图像大小根据此而变化)")]
        public int TextFontSize
        {
            get { return textFontSize; }
            set { textFontSize = value; }
        }
        /// <summary>
        /// Size.Empty is 0 by 0, matching the DefaultValue(0) of Width and Height.
        /// </summary>
        private Size imgSize= Size.Empty;
        /// <summary>
        /// 图像大小,如果小于文本字体大小值,则使用文本字体大小来计算图像大小
        /// </summary>
        [NotifyParentProperty(true),Category("外观扩展"), Bindable(false), Localizable(false), Browsable(false), Description("验证码图像大小,以像素(pix)为单位，如果TextFontSize指定的大小大于该值，则图像大小为TextFontSize指定的大小")]
        public Size ImgSize
        {
            get { return imgSize; }
            set { imgSize = value; }
        }
        /// <summary>
        /// 图像宽度
        /// </summary>
        [Category("外观扩展"), NotifyParentProperty(true),Bindable(false),DefaultValue(0),Description("验证码图像大小的宽度,以像素(pix)为单位，如果TextFontSize指定的大小大于该值，则图像大小为TextFontSize指定的大小")]
        public int Width
        {
            get { return imgSize.Width; }
            // Size is a struct, so changing one dimension builds a new Size that keeps the other.
            // Starting from 0x0, setting Width to 80 and then Height to 30 gives 80x30.
            set { imgSize = new Size(value, imgSize.Height); }
        }
        /// <summary>
        /// 图像高度
        /// </summary>
        [Category("外观扩展"), NotifyParentProperty(true), Bindable(false), DefaultValue(0), Description("验证码图像大小的高度,以像素(pix)为单位，如果TextFontSize指定的大小大于该值，则图像大小为TextFontSize指定的大小")]
        public int Height
        {
            get { return imgSize.Height; }
            set { imgSize = new Size(imgSize.Width, value); }
        }
    }
}
