/*
 * Renders a captcha control (a text box, a code image loaded from the same page and an optional
 * "next image" link) and checks the typed code both on postback and through an Ajax query. The
 * expected code is kept in session under a key built from the control ID. The same key is the
 * input's id and name and the query parameter that marks an image request. On each prerender the
 * posted value is first checked against the old code, then a fresh code is stored. A request
 * carrying that parameter receives only the GIF drawn for the stored code. The script and images
 * are embedded as web resources.
 */
[assembly: System.Web.UI.WebResource("melnotix.AutoAuthCode.script.js", "text/javascript")]
[assembly: System.Web.UI.WebResource("melnotix.AutoAuthCode.loading.gif", "image/gif")]
[assembly: System.Web.UI.WebResource("melnotix.AutoAuthCode.ok.jpg", "image/jpeg")]
[assembly: System.Web.UI.WebResource("melnotix.AutoAuthCode.err.jpg", "image/jpeg")]
namespace melnotix.AutoAuthCode
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Drawing;
    using System.IO;
    using System.Drawing.Imaging;
    using System.Security.Cryptography;

    /// <summary>
    /// 图片验证码控件,优点:自动生成验证码,自动验证验证码
    /// 可验证的字符类型:数字、大小写字母
    /// 错误显示方式:弹出提示一个窗口、显示在图像右边、显示在两个地方
    /// 控制控件的宽度
    /// </summary>
    [ToolboxData("<{0}:AuthCode runat=server></{0}:AuthCode>")]
    public class AuthCode : WebControl
    {
        public AuthCode()
            : base()
        {

        }

        /// <summary>
        /// Empty until GetID runs. Each member that needs it fills it lazily. It serves as the
        /// session key, the input's id and name, and the query parameter that marks an image
        /// request.
        /// </summary>
        private string textID = "";
        /// <summary>
        /// 存储在SESSION中的验证码文本
        /// </summary>
        string Text
        {
            get 
            {
                if (textID == "") GetID();
                string ret = "";
                // Any exception from session access is swallowed here.
                try
                {
                    ret= (string)HttpContext.Current.Session[textID];
                }
                catch{}
                return string.IsNullOrEmpty(ret) ? "1234" : ret;
            }
            set 
            {
                if (textID == "") GetID();
                try
                {
                    // Storing a new code also drops the wrong-guess counter kept under textID +
                    // "$tries", so each new code starts counting from zero.
                    HttpContext.Current.Session[textID] = value;
                    HttpContext.Current.Session.Remove(textID + "$tries");
                }
                catch{}
            }
        }
        /// <summary>
        /// 清除SESSION中存储验证码文本
        /// </summary>
        public void ClearSession()
        {
            if (textID == "") GetID();
            // Removes only the code; the "$tries" counter stays in session.
            HttpContext.Current.Session.Remove(textID);
        }

        #region 扩展属性
        /// <summary>
        /// 当前验证码是否正确
        /// </summary>
        [Browsable(false)]
        public bool IsMatch
        {
            // Reads the session directly rather than through Text, so a missing or empty stored
            // code, or an empty posted field, gives false. Without IsMatchCase both sides are
            // lowercased, e.g. posted "ab3k" matches stored "AB3K".
            get {
                if(textID == "")GetID();
                if (textID == "") return false;
                if (HttpContext.Current.Session[textID] == null) return false;
                if (string.IsNullOrEmpty(HttpContext.Current.Session[textID].ToString())) return false;
                if (string.IsNullOrEmpty(HttpContext.Current.Request.Form[textID])) return false;
                if (IsMatchCase)
                    return HttpContext.Current.Request.Form[textID].ToString() == HttpContext.Current.Session[textID].ToString();
                
                    return HttpContext.Current.Request.Form[textID].ToString().ToLower() == HttpContext.Current.Session[textID].ToString().ToLower();
            
            }
        }
        /// <summary>
        /// Getter only, over a field created with the control and not kept in ViewState. Content
        /// serialization lets the designer persist its sub-properties, and the type converter
        /// supplies its string form.
        /// </summary>
        [Description("验证码图像样式"), Category("外观扩展"),TypeConverter(typeof(ImageStyleTypeConver)),DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ImageStyle ImageStyle
        {
            get
            {
                return imageStyle;
            }
        }
        /// <summary>
        /// 文本框控件宽度
        /// </summary>
        [DefaultValue("50px"), Bindable(false), Category("外观扩展"), Localizable(false), Description("文本框控件宽度")]
        public Unit TextControlWidth
        {
            // Like the properties below, this is backed by ViewState and returns its default
            // whenever nothing has been stored.
            get { return ViewState["TextControlWidth"] == null ? Unit.Pixel(50) : (Unit)ViewState["TextControlWidth"];  }
            set { ViewState["TextControlWidth"] = value; }
        }
        /// <summary>
        /// 提示更换图片的文本
        /// </summary>
        [DefaultValue("换一张图片"), Bindable(false), Category("外观扩展"), Localizable(false), Description("提示更换图片信息，该提示信息同时显示于图片上面及图片左边")]
        public string NextImgText
        {
            get { return ViewState["NextImgText"] == null ? "换一张图片" : ViewState["NextImgText"].ToString(); }
            set { ViewState["NextImgText"] = value; }
        }
        /// <summary>
        /// 是否显示“换一张图片”文本
        /// </summary>
        [DefaultValue(true), Bindable(false), Category("外观扩展"), Localizable(false), Description("是否在图片左边显示提示更换图片信息")]
        public bool IsShowNextImgText
        {
            get { return ViewState["IsShowNextImgText"] == null ? true : (bool)ViewState["IsShowNextImgText"]; }
            set { ViewState["IsShowNextImgText"] = value; }
        }
        /// <summary>
        /// 是否允许用户换一张图片
        /// </summary>
        [DefaultValue(true), Bindable(false), Category("外观扩展"), Localizable(false), Description("是否充许换一张图片")]
        public bool EnableNextImgText
        {
            get { return ViewState["EnableNextImgText"] == null ? true : (bool)ViewState["EnableNextImgText"]; }
            set { ViewState["EnableNextImgText"] = value; }
        }
        /// <summary>
        /// 当验证码错误时显示方式
        /// </summary>
        [DefaultValue(ErrorShowTypes.ImageOnRight), Bindable(false), Category("外观扩展"), Localizable(false), Description("验证码错误显示方式")]
        public ErrorShowTypes ErrorShowType
        {
            get { return ViewState["ErrorShowType"] == null ? ErrorShowTypes.ImageOnRight : (ErrorShowTypes)ViewState["ErrorShowType"]; }
            set { ViewState["ErrorShowType"] = value; }
        }
        /// <summary>
        /// 验证码文本类型,如要组合请使用“+”加合
        /// </summary>
        [DefaultValue(CodeStringTypes.Number), Bindable(false), Category("外观扩展"), Localizable(false), Description("验证码字符类型,组合枚举值")]
        public CodeStringTypes CodeStringType
        {
            get { return ViewState["CodeStringType"] == null ? CodeStringTypes.Number : (CodeStringTypes)ViewState["CodeStringType"]; }
            set { ViewState["CodeStringType"] = value; }
        }
        /// <summary>
        /// 验证码文本长度,默认为4,最小为4
        /// </summary>
        [DefaultValue(4), Bindable(false), Category("外观扩展"), Localizable(false), Description("验证码字符长度,最少为4")]
        public int CodeStringLength
        {
            // Clamped on both read and write: setting 2 stores 4, and a smaller value found in
            // ViewState still reads as 4.
            get { int ret= ViewState["CodeStringLength"] == null ?4 : (int)ViewState["CodeStringLength"]; return ret < 4 ? 4 : ret; }
            set { if (value < 4) ViewState["CodeStringLength"] = 4; else  ViewState["CodeStringLength"] = value; }
        }
        /// <summary>
        /// 验证码图像类型
        /// </summary>
        [DefaultValue(ImageTypes.SimpleNoisePoint), Bindable(false), Category("外观扩展"), Localizable(false), Description("验证码图像类型")]
        public ImageTypes ImageType
        {
            get { return ViewState["ImageType"] == null ? ImageTypes.SimpleNoisePoint : (ImageTypes)ViewState["ImageType"]; }
            set { ViewState["ImageType"] = value; }
        }
        /// <summary>
        /// 是否对验证码值进行区分大小写的验证
        /// </summary>
        [DefaultValue(false), Bindable(false), Category("外观扩展"), Localizable(false), Description("验证码验证时是否区分大小写")]
        public bool IsMatchCase
        {
            get { return ViewState["IsMatchCase"] != null && (bool)ViewState["IsMatchCase"]; }
            set { ViewState["IsMatchCase"] = value; }
        }
        /// <summary>
        /// 验证码控件布局方向
        /// </summary>
        [DefaultValue(LayoutDirections.Horizontal), Bindable(false), Category("外观扩展"), Localizable(false), Description("控件各部分排列方向,排列的部分包括文本框、图片、\"换一张图片\"文本")]
        public LayoutDirections LayoutDirection
        {
            get { return ViewState["LayoutDirection"] == null ? LayoutDirections.Horizontal : (LayoutDirections)ViewState["LayoutDirection"]; }
            set { ViewState["LayoutDirection"] = value; }
        }
        /// <summary>
        /// 是否启用客户端脚本验证
        /// </summary>
        [DefaultValue(true), Bindable(false), Category("外观扩展"), Localizable(false), Description("是否使用客户端脚本验证，验证内容包括是否为空、长度是否正确")]
        public bool EnableClientValidate
        {
            get { return ViewState["EnableClientValidate"] == null ? true : (bool)ViewState["EnableClientValidate"]; }
            set { ViewState["EnableClientValidate"] = value; }
        }


        /// <summary>
        /// A separate instance per control, handed to GetBitmap when the image is drawn.
        /// </summary>
        private ImageStyle imageStyle = new ImageStyle();
        /// <summary>
        /// 回发的验证码是否正确：在存入新验证码之前得出
        /// </summary>
        private bool postedIsMatch;
        #endregion

        #region 生成验证码
        /// <summary>
        /// 根据当前验证码显示文本及图像样式生成图像
        /// </summary>
        /// <param name="codeText">验证码字符串</param>
        /// <param name="imgStyle">验证码图像样式</param>
        /// <returns></returns>
        public virtual Bitmap GetBitmap(string codeText,ImageStyle imgStyle)
        {
            // Drawing is delegated to BitmapProvide with the current ImageType. The method is
            // virtual, so a subclass can draw the code differently.
            return BitmapProvide.GetBitmap(ImageType, codeText,imgStyle);
        }
        protected override void OnPreRender(EventArgs e)
        {
            // An Ajax request carrying ___command is answered inside ParseAjaxCommand, so no new
            // code is generated on that request.
            if (!string.IsNullOrEmpty(HttpContext.Current.Request.QueryString["___command"]))
            {
                ParseAjaxCommand(HttpContext.Current.Request.QueryString["___command"], HttpContext.Current.Request.QueryString["___param"]);
                return;
            }
            if (textID == "") GetID();
            // This must run before Text is set, because the setter overwrites the session code;
            // afterwards the posted value would be compared with the new code. Every request that
            // reaches here stores a fresh code, including the image request, which then draws that
            // code. So the valid code is always the one from the latest image load.
            postedIsMatch = IsMatch;
            Text = GetCodeString();
            // A failed postback gets an alert only when ErrorShowType is ImageAndAlert or
            // AlertMessage.
            string alertScript = "";
            if (this.Page != null && this.Page.IsPostBack && !postedIsMatch
                && (ErrorShowType == ErrorShowTypes.ImageAndAlert || ErrorShowType == ErrorShowTypes.AlertMessage)
                )
            {
                alertScript = "\n <script>alert(\"验证码错误\");</script>";
            }
            string validateScript = "";
            // The script blocks submit in three cases: the field is empty, its length differs from
            // the code just stored (so from CodeStringLength), or the page flag ___IsValidate is
            // false. The form id falls back to "form1" when the page has no server form. MSIE user
            // agents get attachEvent; other browsers have onsubmit assigned.
            if (this.EnableClientValidate)
                validateScript = "\n <script>\n     function ___authCode_checkCode(){\n         if(document.getElementById('"+textID+"').value==''){alert('请输入验证码!');return false;}\n         else if(document.getElementById('"+textID+"').value.length!="+Text.Length+"){alert('验证码输入长度有误!');return false;}\n         else if(!___IsValidate){alert('验证码输入错误!');return false;}\n         return true;\n     }\n     if (window.navigator.userAgent.indexOf(\"MSIE\")>=1)\n         document.getElementById('"+(this.Page.Form == null ? "form1" : this.Page.Form.ClientID)+"').attachEvent(\"onsubmit\",___authCode_checkCode);\n     else\n         document.forms['"+(this.Page.Form == null ? "form1" : this.Page.Form.ClientID)+"'].onsubmit=___authCode_checkCode;\n </script>\n " ;
            if (alertScript != "")
                this.Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "___authScript", alertScript);
            if (validateScript != "")
                this.Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "___authValidateScript", validateScript);
            this.Page.ClientScript.RegisterClientScriptInclude("___ajax", this.Page.ClientScript.GetWebResourceUrl(this.GetType(), "melnotix.AutoAuthCode.script.js"));
            base.OnPreRender(e);
        }
        /// <summary>
        /// 输出控件代码
        /// </summary>
        /// <param name="writer">编写器</param>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            // Without a page or server form no tags are written, and RenderContents writes a
            // placeholder instead. Otherwise the control's tag is a span carrying its ID, preceded
            // by an HTML comment banner.
            if (this.Page == null || this.Page.Form == null) return;
            if (this.ID == null) this.EnsureID();
            string text = "\n <!--####################################################################################-->\n <!--#                               Auto Auth-Code 说明                                #-->\n <!--#                作者：示例作者  联系：author@mail.example 时间:2009-05-11          #-->\n <!--#           欢迎使用本控件，你可以免费自由使用本控件，但请保留本说明信息           #-->\n <!--####################################################################################-->";
            writer.Write(text + "\n <span id=\"" + this.ID + "\">");
        }
        /// <summary>
        /// 输出控件结尾代码
        /// </summary>
        /// <param name="writer">编写器</param>
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            if (this.Page == null || this.Page.Form == null) return;
            writer.Write("\n </span>\n");
        }
        /// <summary>
        /// 输出控件的正文
        /// </summary>
        /// <param name="output">编写器</param>
        protected override void RenderContents(HtmlTextWriter output)
        {

            if (this.Page == null || this.Page.Form == null)
            {
                output.Write("<span>&nbsp;&nbsp;&nbsp;Auto Auth-Code&nbsp;&nbsp;&nbsp;</span>");
                return;
            }
            bool isReq = false;
            string lastValue = "";
            try
            {
                // isReq is true for a normal page request, one whose query string lacks textID. A
                // request with that parameter is an image request. lastValue is the posted text,
                // so the box keeps what was typed.
                isReq = string.IsNullOrEmpty(HttpContext.Current.Request.QueryString[textID]);
                lastValue = HttpContext.Current.Request.Form[textID];
            }
            catch
            {
            }
            if (isReq)
            {
                string onClickScript = "";
                // The link appears only when switching is both allowed and shown. Its URL combines
                // "?" + textID + "=c" + a server random number with a client Math.random value, so
                // each click gives a distinct URL and the image is fetched again.
                if (EnableNextImgText && IsShowNextImgText)
                {
                    onClickScript = "\n         <td style=\"padding:0;margin:0;height:25px;line-height:25px;\" valign=\"bottom\">\n             <span style=\"cursor:pointer;color:#ff7755; font-size:12px;text-decoration:underline;\" \n             onclick=\"document.getElementById('" + textID + IdSeparator + "img').src='?" + textID + "=c" + (new Random().Next(10000, 55555)) + "&___clientRandom='+Math.random()\" >" + NextImgText + "</span>\n         </td>";
                }
                string display = "display:none;";
                // The error image is visible after a failed postback when ErrorShowType is
                // ImageAndAlert or ImageOnRight. The loading and ok images always start hidden.
                if (this.Page != null && this.Page.IsPostBack && !postedIsMatch
                    && (ErrorShowType == ErrorShowTypes.ImageAndAlert || ErrorShowType == ErrorShowTypes.ImageOnRight)
                    )
                    display = "";
                
                string checkImg = "<td id=\"___authStr\"><img title=\"正在验证...\" style=\"display:none;\" src=\"" + this.Page.ClientScript.GetWebResourceUrl(this.GetType(), "melnotix.AutoAuthCode.loading.gif")+ "\" /><img title=\"验证码正确!\" style=\"display:none;\" src=\"" + this.Page.ClientScript.GetWebResourceUrl(this.GetType(), "melnotix.AutoAuthCode.ok.jpg") + "\" /><img title=\"验证码错误!\" style=\""+display+"\" src=\"" + this.Page.ClientScript.GetWebResourceUrl(this.GetType() , "melnotix.AutoAuthCode.err.jpg")+ "\" /></td>";
                string p = "";
                // In vertical layout p closes the row and opens a new one between cells, so the
                // text box, the image and the link each take their own row.
                if (LayoutDirection == LayoutDirections.Vertical)
                    p = "\n     </tr><tr>";
                // Every edit of the input calls GetIsValidate with its value. The image src is a
                // query on textID, so loading it takes the image branch below. Its onclick is left
                // out when EnableNextImgText is false.
                output.Write("\n <table border=\"0\" cellpadding=\"0\" cellspacing=\"2\" style=\"height:25px;\" >\n     <tr>\n         <td style=\"padding:0;margin:0;height:25px;\" >\n             <table cellpadding=\"0\" cellspacing=\"0\"><tr><td>\n                 <input type=\"text\" title=\"请输入右边图片显示的字符\" onblur=\"GetIsValidate(this.value);\" onkeyup=\"GetIsValidate(this.value);\" onmouseup=\"GetIsValidate(this.value);\" onchange=\"GetIsValidate(this.value);\" style=\"width:" + this.TextControlWidth + "\" id=\"" + textID + "\" name=\"" + textID + "\" value=\"" + HttpUtility.HtmlAttributeEncode(lastValue) + "\" />\n             </td>\n" + checkImg + "\n             </tr></table>\n         </td>" + p + "\n         <td style=\"padding:0;margin:0;padding-top:0 !important;padding-top:2px;height:25px;\">\n             <img style=\"cursor:pointer;\" title=\"" + NextImgText + "\" id=\"" + textID + IdSeparator + "img\" border=\"0\" alt=\"\" " + (!EnableNextImgText ? "" : "onclick=\"this.src='?" + textID + "=c" + (new Random().Next(100000, 555555)) + "&___clientRandom='+Math.random()\"") + " src=\"?" + textID + "=c" + (new Random().Next(555555, 999999)) + "\" />\n         </td>" + p + onClickScript + "\n     </tr>\n </table>\n ");
            }
            else
            {
                // Image request: draws the code that OnPreRender just stored, then ends the
                // response.
                WriteImage(Text);
            }
        }
        /// <summary>
        /// EnsureID assigns an automatic ID when none is set, and UniqueID gives a second fallback.
        /// With ID "code1" and separator '$', textID becomes "code1$codeText".
        /// </summary>
        private void GetID()
        {
            if (this.ID == null)
                this.EnsureID();
            if (this.ID == null)
                this.ID = "checkcode_" + this.UniqueID;
            textID = this.ID + IdSeparator + "codeText";
        }
        /// <summary>
        /// Builds a pool from the flags: Number gives 10 characters, Number plus UpperLetter gives
        /// 36, and all three give 62. At least one flag must be set, or the modulo below divides by
        /// zero. Each character comes from 4 random bytes read as a uint, modulo the pool size. For
        /// example, with 36 characters a value of 1000 gives index 28, which is 'S'.
        /// </summary>
        private string GetCodeString()
        {
            List<int> rands = new List<int>();
            if ((CodeStringType & CodeStringTypes.Number) > 0)
                for (int i = '0'; i <= '9'; i++)
                    rands.Add(i);
            if ((CodeStringType & CodeStringTypes.UpperLetter) > 0)
                for (int i = 'A'; i <= 'Z'; i++)
                    rands.Add(i);
            if ((CodeStringType & CodeStringTypes.LowerLetter) > 0)
                for (int i = 'a'; i <= 'z'; i++)
                    rands.Add(i);
            RandomNumberGenerator r = RandomNumberGenerator.Create();
            byte[] buffer = new byte[4];
            string result = "";
            for (int i = 0; i < CodeStringLength; i++)
            {
                r.GetBytes(buffer);
                int index = (int)(BitConverter.ToUInt32(buffer, 0) % (uint)rands.Count);
                int code = rands[index];
                result += ((char)code).ToString();
            }
            return result;
        }
        private void WriteImage(string codeText)
        {
            // A blank code writes nothing and leaves the page response alone.
            if ((codeText == null) || ((codeText.Trim() == string.Empty)))
                return;
            Bitmap img = GetBitmap(codeText,this.ImageStyle);
            if (img != null)
            {
                MemoryStream ms = new MemoryStream();
                img.Save(ms, ImageFormat.Gif);
                try
                {
                    // Expiry in the past plus no-cache makes each load fetch a new image.
                    // ClearContent drops any page output buffered so far. Write errors are
                    // swallowed, but End still runs.
                    HttpContext.Current.Response.Expires = -1;
                    HttpContext.Current.Response.ExpiresAbsolute = DateTime.Now.AddSeconds(-1);
                    HttpContext.Current.Response.CacheControl = "no-cache";
                    HttpContext.Current.Response.ClearContent();
                    HttpContext.Current.Response.ContentType = ("image/Gif");
                    HttpContext.Current.Response.BinaryWrite(ms.ToArray());
                }
                catch { }
                ms.Close();
                ms.Dispose();
                img.Dispose();
                // Ends the request so nothing of the page follows the GIF bytes.
                HttpContext.Current.Response.End();
            }
        }
        private void ParseAjaxCommand(string command, string param)
        {
            // Only "GetIsValidate" is handled. Any other command does nothing, but OnPreRender
            // still returns early, so no new code is stored on that request.
            switch (command)
            {
                case "GetIsValidate":
                    {
                        string code = Text;
                        bool isValidate = IsMatchCase ? code == param : string.Equals(code, param, StringComparison.OrdinalIgnoreCase);
                        // 完整长度的错误验证三次后换一个验证码，使其不能被逐一试出
                        if (!isValidate && param != null && param.Length == code.Length)
                        {
                            // Counts only wrong guesses of full length. With a 4-character code,
                            // three wrong 4-character guesses give counts 1, 2 and 3. At 3 a new
                            // code is stored, and the setter then resets the counter.
                            int tries = HttpContext.Current.Session[textID + "$tries"] == null ? 1 : (int)HttpContext.Current.Session[textID + "$tries"] + 1;
                            HttpContext.Current.Session[textID + "$tries"] = tries;
                            if (tries >= 3) Text = GetCodeString();
                        }
                        // Discards buffered page output and answers with the bool's text, "True"
                        // or "False".
                        HttpContext.Current.Response.Clear();
                        HttpContext.Current.Response.Write(isValidate);
                        HttpContext.Current.Response.End();
                    }
                    break;
            }
        }
        #endregion
    }
}
