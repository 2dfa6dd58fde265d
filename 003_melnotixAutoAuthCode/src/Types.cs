using System.Web.UI;
using System.Web;

namespace melnotix.AutoAuthCode{
    /// <summary>
    /// 用户验证码包含的字符集合
    /// </summary>
    public enum CodeStringTypes
    {
        /// <summary>
        /// 数字
        /// </summary>
        Number = 0x1,

        /// <summary>
        /// 小写字母
        /// </summary>
        LowerLetter = 0x2,

        /// <summary>
        /// 大写字母
        /// </summary>
        UpperLetter = 0x4
    }

    /// <summary>
    /// 错误验证消息提示的方式
    /// </summary>
    public enum ErrorShowTypes
    {
        /// <summary>
        /// 验证码图片显示在右侧
        /// </summary>
        ImageOnRight = 0,

        /// <summary>
        /// 使用弹出对话框给出提示
        /// </summary>
        AlertMessage = 1,

        /// <summary>
        /// 既有错误信息提示,又有验证码图片
        /// </summary>
        ImageAndAlert = 2,

        /// <summary>
        /// 啥都不显示
        /// </summary>
        None = 3
    }

    /// <summary>
    /// 布局的方式
    /// </summary>
    public enum LayoutDirections
    {

        /// <summary>
        /// 水平
        /// </summary>
        Horizontal = 0,

        /// <summary>
        /// 垂直
        /// </summary>
        Vertical = 1
    }

    /// <summary>
    /// 图片的类型
    /// </summary>
    public enum ImageTypes
    {
        /// <summary>
        /// 绘制干扰线和随机颜色的噪点进行干扰（相当弱的验证码）
        /// </summary>
        SimpleNoisePoint = 0,

        /// <summary>
        /// 绘制贝瑟曲线进行干扰（相对弱的验证码）
        /// </summary>
        SimpleNoiseLine = 1,

        /// <summary>
        /// 绘制水平和垂直线相间隔的干扰
        /// </summary>
        GridBackground = 2
    }
}
