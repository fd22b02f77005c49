/*
 * A server control that renders a file input, a submit button and a label, plus client script that
 * can show more file inputs, and on postback saves the posted file under SavePath.
 * CreateChildControls builds the children and registers the script. On postback the button's Click
 * runs UpLoad_Save, which checks the file in turn for emptiness, size, extension (through
 * CheckFileExt) and an existing target, and then saves it or replaces the form with a message. The
 * properties must be set before the children are created, because the script and checks read the
 * fields.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace ElsaFen
{
	/// <summary>
	/// ElsaFen 的摘要说明。
	/// </summary>
	public class ElsaFen : System.Web.UI.Control, INamingContainer
	{
		private int _MaxUpLoad = 5;
		private string _SavePath = "UpLoadFile/";
		/// <summary>
		/// Held in bytes, so the default is 102400.
		/// </summary>
		private int _MaxFileSize = 100 * 1024;
		private string _Extension = "gif,jpg,jpeg,bmp,png,rar,txt,zip,mid";
		/// <summary>
		/// Computed once, when the control is constructed, by joining the date and time parts with
		/// no padding or separators, so month 3 gives "3" rather than "03".
		/// </summary>
		private string  _FileName = System.DateTime.Now.Year.ToString() + System.DateTime.Now.Month.ToString() + System.DateTime.Now.Day.ToString()+System.DateTime.Now.Hour.ToString()+System.DateTime.Now.Minute.ToString()+System.DateTime.Now.Second.ToString();
		
		private HtmlInputFile htmlInputFile;
		private System.Web.UI.WebControls.Button button;
		private System.Web.UI.WebControls.Label label;
		public ElsaFen()
		{
		}

		protected override void CreateChildControls()
		{
			htmlInputFile = new HtmlInputFile();
			htmlInputFile.Name = "file1";
			
			button =new System.Web.UI.WebControls.Button();
			button.Text="上传";
			// The handler is wired only on postback, the only request in which a click can be
			// raised.
			if(this.Page.IsPostBack)
			button.Click +=new EventHandler(UpLoad_Save);
			label=new Label();
			// Raw HTML whose button calls uploadframe from RegScript to reveal the hidden
			// Setupload div.
			label.Text = "<input type=button name=setload onClick='uploadframe(20);' value=批量上传>"
				+ "<font size=2>请选择你要上传的文件。</font><br>";

	
			// setid fills the empty upid div with one file input per requested count.
			this.Controls.Add (new LiteralControl("<DIV id=Setupload style='display:none'>设置上传的个数"+
				"<input type='text' value='1' name='upcount' style='width:40'>"
				+"<input type='button' name='Button' onClick='setid();' value='设定'>"+
				"(每次可以设置同时上传<font color='#FF0000'>5</font>个文件)</div><div id='upid'></div>"));
			this.Controls.Add(htmlInputFile);
			this.Controls.Add(button);
			this.Controls.Add(label );

			RegScript();
		

			base.CreateChildControls ();
		}

		private void UpLoad_Save(object sender, EventArgs e)
		{
			// Each rejection hides the input and button and shows a message with a back link, so
			// only a successful save leaves the form visible.
			if( htmlInputFile.PostedFile.ContentLength<=0)
			{
				htmlInputFile.Visible = false;
				button.Visible = false;
				label.Text = "请选择你要上传的文件，[ <a href=# onclick=history.go(-1)>重新上传</a> ]！";
				
			}
			else if (htmlInputFile.PostedFile.ContentLength > this._MaxFileSize)
			{
				htmlInputFile.Visible = false;
				button.Visible = false;
				label.Text = "上传的文件大小超过了限制　[ <a href=# onclick=history.go(-1)>重新上传</a> ]！";
			}
			else
			{
				string FileExt; 
				FileExt = System.IO.Path.GetExtension(htmlInputFile.PostedFile.FileName); //获取文件的扩展名       
        
				if (!CheckFileExt(FileExt))
				{ 
					htmlInputFile.Visible = false;
					button.Visible = false;					
					label.Text = "该版面限制了不能上传此类型的文件，[ <a href=# onclick=history.go(-1)>重新上传</a> ]！";
				}
				else
				{
					//判断文件是否存在，并处理已经存在的相同文件名的文件
					//文件存放的文件名，修改此处可以按自行设定命名规则。
					string newfilePath = System.Web.HttpContext.Current.Server.MapPath(_SavePath+_FileName+ FileExt);
					// The path is SavePath plus FileName plus the extension with its dot, for
					// example "UpLoadFile/" + name + ".jpg", mapped to disk by Server.MapPath.
					if (System.IO.File.Exists(newfilePath ))
					{
						htmlInputFile.Visible =false;
						button.Visible = false;	
						label.Text = "已经存在同名文件，请重新指定文件名，[ <a href=# onclick=history.go(-1)>重新上传</a> ]！";
					}
					else
					{
						// Only the posted file of this one input is saved.
						htmlInputFile.PostedFile.SaveAs(newfilePath);
					}
					
				}
			}
		}

		private void RegScript()
		{
			string strScript;

					// _MaxUpLoad is baked into the script text here, so a MaxUpLoad change after
					// child creation does not reach the client.
					strScript=@"<script language=""javascript"">
				function setid()
				{
					str='';
					if(!window.form.upcount.value)
						window.form.upcount.value=1;
						if(window.form.upcount.value>"+_MaxUpLoad+ @"){
							alert(""您最多只能同时上传"+_MaxUpLoad+ @"个文件!"");
							window.form.upcount.value = "+_MaxUpLoad+ @";
						setid();
						}
						else{
							for(i=1;i<=window.form.upcount.value;i++)
								str+='文件'+i+':<input type=""file"" name=""file'+i+'"" style=""width:200""><br>';
						document.getElementById(""upid"").innerHTML=str;

						var num=i*16
						var obj=parent.document.getElementById(""UpLoadFrame"");
						if (parseInt(obj.height)+num>=24) {
							obj.height = 24 + num;	
						}
					}
				}
				function uploadframe(num)
				{
					var obj=parent.document.getElementById(""UpLoadFrame"");
					if (parseInt(obj.height)+num>=24) {
						obj.height = parseInt(obj.height) + num;
						document.getElementById(""Setupload"").style.display="""";
						}
					}
			</script>";
		
			
			// The fixed key means the block is emitted once per page, even with several instances
			// of the control.
			Page.RegisterClientScriptBlock("_Script", strScript);
		}
		

		#region 属性
		/// <summary>
		/// 上传最大的个数，默认5个
		/// </summary>
		public int MaxUpLoad
		{
			get{return this._MaxUpLoad;}
			set{this._MaxUpLoad = value;}
		}

		/// <summary>
		/// 文件保存的路径
		/// </summary>
		public string SavePath
		{
			get{return this._SavePath;}
			set{this._SavePath = value;}
		}

		/// <summary>
		/// 文件上传大小的限制，默认：100KB(单位：KB)
		/// </summary>
		public int MaxFileSize
		{
			get{return this._MaxFileSize;}
			// The setter takes kilobytes but stores bytes, so setting 200 makes the getter return
			// 204800.
			set{this._MaxFileSize = value*1024;}
		}

		/// <summary>
		/// 上传文件类型的限制，多种文件类型用逗号隔开，
		/// 例gif,jpg,rar,默认：gif,jpg,jpeg,bmp,png,rar,txt,zip,mid 
		/// </summary>
		public string Extension
		{
			get{return this._Extension;}
			set{this._Extension = value;}
		}

		/// <summary>
		/// 文件名，默认：年月日时分秒
		/// </summary>
		public string FileName
		{
			get{return this._FileName  ;}
			set{this._FileName  = value;}
		}
		#endregion


		#region 方法
		private bool CheckFileExt(string FileExt)
		{             //检查文件扩展名是否合法
			// Substring matches, so ".aspx" is also caught by ".asp". These extensions are refused,
			// in either case, even if listed in Extension.
			FileExt = FileExt.ToLower();
			if (FileExt.IndexOf(".asp") >= 0 || FileExt.IndexOf(".aspx") >= 0 || FileExt.IndexOf(".asa") >= 0)
				return false;

			// GetExtension yields an empty string for a name with no dot, and such files are
			// refused.
			if (FileExt.Length == 0)
				return false;

			//得到允许上传的文件扩展名
			FileExt = FileExt.Remove(0, 1);
			// The leading dot has already been removed, so ".JPG" is compared as "JPG".
			string[] allowedExts = this._Extension.Split(',');
			int i = 0;
			for (i=0; i<allowedExts.Length; i++)
			{
				// A case-insensitive match with no trimming: "JPG" matches "jpg", but
				// "gif, jpg" yields " jpg".
				if (String.Compare(FileExt, allowedExts[i], true) == 0)
					return true;
			}
			// An extension that matches no listed entry is refused.
			return false;
		} 
		#endregion
	}
}	
