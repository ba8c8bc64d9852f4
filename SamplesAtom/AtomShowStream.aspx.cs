using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using Web20Tools.Feed.Atom ;

namespace Samples.Atom {
	/// <summary>
	/// Summary description for ShowStream.
	/// </summary>
	public class AtomShowStream : System.Web.UI.Page {
		protected void Page_Load(object sender, System.EventArgs e) {
            Response.ContentType = "application/xml";
			License.LoadLicense();

			Uri url ;
			if(!IsPostBack && Request.QueryString["url"] != null && Uri.TryCreate(Request.QueryString["url"], UriKind.Absolute, out url)
				&& (url.Scheme == Uri.UriSchemeHttp || url.Scheme == Uri.UriSchemeHttps)){
				try{
					AtomFeed atomFeed = AtomFeed.Load(Request.QueryString["url"]) ;		
					switch(atomFeed.Version){
						case AtomVersion.Atom03 :
						case AtomVersion.AtomDraft0201 :
							AtomFeed03 atomFeed03 = (AtomFeed03) atomFeed ;
							atomFeed03.Save(Response.OutputStream) ;
							break ;
						case AtomVersion.Atom10 :
							AtomFeed10 atomFeed10= (AtomFeed10) atomFeed ;
							atomFeed10.Save(Response.OutputStream);
							break ;
						default :
							break ;
					}
				}catch(Exception ex){
					Response.Write(ex.Message) ;
				}
			}
		}

		override protected void OnInit(EventArgs e) {
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent() ;		
			base.OnInit(e);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
		}
	}
}
