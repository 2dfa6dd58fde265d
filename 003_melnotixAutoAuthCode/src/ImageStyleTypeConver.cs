/*
 * Converts ImageStyle to and from a comma-separated "Key=value" string for the designer and
 * markup. ConvertTo always writes all eight settings in a fixed order. ConvertFrom reads back any
 * subset and leaves missing keys at the ImageStyle defaults. Colors round-trip through Color.Name
 * on the way out and ToColor on the way in.
 */
namespace melnotix.AutoAuthCode
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Globalization;
    /// <summary>
    /// 验证码图像转换类,说明与ImageStyle类相同
    /// </summary>
    public class ImageStyleTypeConver : ExpandableObjectConverter
    {
        /// <summary>
        /// 是否可转换为ImageStyle类
        /// </summary>
        /// <param name="context">描述符</param>
        /// <param name="sourceType">源类型</param>
        /// <returns>是否可以转换</returns>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            // Strings are accepted; other source types are left to the expandable-object base.
            if (sourceType == typeof(string)) return true;
            return base.CanConvertFrom(context, sourceType);
        }
        /// <summary>
        /// 是否可将ImageStyle类转换为其它类型
        /// </summary>
        /// <param name="context">描述符</param>
        /// <param name="destinationType">目标类型</param>
        /// <returns>是否可以转换</returns>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (destinationType == typeof(string)) return true;
            return base.CanConvertTo(context, destinationType);
        }
        /// <summary>
        /// 从value值转换为ImageStyle类
        /// </summary>
        /// <param name="context">上下文</param>
        /// <param name="culture">区域</param>
        /// <param name="value">值</param>
        /// <returns>结果</returns>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            ImageStyle imgStyle = new ImageStyle();
            Dictionary<string, string> valueDic = new Dictionary<string, string>();
            // A value that is not a string yields a default ImageStyle.
            if (value is string)
            {
                string str = value as string;
                // Empty entries are dropped, and each item is split at its first '='. Items
                // without '=' are ignored. Keys are not trimmed, so "ImgBgColor = Red" matches
                // nothing. A repeated key makes Dictionary.Add throw ArgumentException.
                string[] items = str.Split(new string[] {","}, StringSplitOptions.RemoveEmptyEntries);
                for (int i = 0; i < items.Length; i++)
                {
                    if (items[i].Contains("="))
                        valueDic.Add(items[i].Substring(0,items[i].IndexOf("=")), items[i].Substring(items[i].IndexOf("=")+1));
                }
                if (valueDic.ContainsKey("ImgBgColor")) imgStyle.ImgBgColor = ToColor(valueDic["ImgBgColor"]);
                if (valueDic.ContainsKey("ImgBorderColor")) imgStyle.ImgBorderColor = ToColor(valueDic["ImgBorderColor"]);
                if (valueDic.ContainsKey("ImgNoiseColor")) imgStyle.ImgNoiseColor = ToColor(valueDic["ImgNoiseColor"]);
                if (valueDic.ContainsKey("TextColor1")) imgStyle.TextColor1 = ToColor(valueDic["TextColor1"]);
                if (valueDic.ContainsKey("TextColor2")) imgStyle.TextColor2 = ToColor(valueDic["TextColor2"]);
                // int.Parse throws FormatException on non-numeric text, for example
                // "TextFontSize=big".
                if (valueDic.ContainsKey("TextFontSize")) imgStyle.TextFontSize = int.Parse(valueDic["TextFontSize"]);
                if (valueDic.ContainsKey("Width")) imgStyle.Width = int.Parse(valueDic["Width"]);
                if (valueDic.ContainsKey("Height")) imgStyle.Height = int.Parse(valueDic["Height"]);
                return imgStyle;
            }
            return imgStyle;
        }
        /// <summary>
        /// 颜色名称转换为颜色：已知颜色按名称，自定义颜色按 Color.Name 给出的十六进制 ARGB 值
        /// </summary>
        private static Color ToColor(string name)
        {
            int argb;
            // Hex is tried first. A custom color's Name such as "ff336699" parses to an int that
            // wraps negative when the top bit is set, and FromArgb gives A=ff, R=33, G=66, B=99.
            // Known names such as "White" fail the hex parse and go to FromName.
            return int.TryParse(name, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out argb) ? Color.FromArgb(argb) : Color.FromName(name);
        }
        /// <summary>
        /// 从ImageStyle类转换为其他类型
        /// </summary>
        /// <param name="context">上下文</param>
        /// <param name="culture">区域</param>
        /// <param name="value">值</param>
        /// <param name="destinationType">目标类型</param>
        /// <returns>结果</returns>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // Any non-null value that is not an ImageStyle throws, whatever the destination type.
            if (value != null && !(value is ImageStyle))
                throw new Exception("错误的类型！");
            if (destinationType == typeof(string))
            {
                
                // A null style becomes an empty string, which ConvertFrom turns back into
                // defaults.
                if (value == null) return string.Empty;
                ImageStyle imgStyle = value as ImageStyle;
                // A default style gives
                // "ImgBgColor=White,ImgBorderColor=DeepSkyBlue,ImgNoiseColor=GreenYellow,TextColor1=DeepSkyBlue,TextColor2=BlueViolet,TextFontSize=17,Width=0,Height=0".
                return "ImgBgColor=" + imgStyle.ImgBgColor.Name + ",ImgBorderColor=" + imgStyle.ImgBorderColor.Name + ",ImgNoiseColor=" + imgStyle.ImgNoiseColor.Name + ",TextColor1=" + imgStyle.TextColor1.Name + ",TextColor2=" + imgStyle.TextColor2.Name + ",TextFontSize=" + imgStyle.TextFontSize+",Width="+imgStyle.Width+",Height="+imgStyle.Height;
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
