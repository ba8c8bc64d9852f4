using System;
using Web20Tools.Feed.Atom;
using Web20Tools.Feed;

namespace Samples.Atom
{
	/// <summary>
	/// This class is used to show the Generated content
	/// in external form (XML) based on the condition (feed type). 
	/// The content is shown in a new window.
	/// </summary>
	public class AtomShowFeed : System.Web.UI.Page
	{		   
		protected void Page_Load(object sender, System.EventArgs e)
		{
			//The license information is loaded here for each feed type
			License.LoadLicense();

			Response.ContentType = "application/xml";
			
			if (!IsPostBack && Session["AtomFeed"] != null)
			{
				try
				{
					AtomFeed objFeed = (AtomFeed) Session["AtomFeed"];
					switch(objFeed.GetType().Name)
					{
						case "AtomFeed10":
							AtomFeed10 atomFeed10 
                                = (AtomFeed10) objFeed;
							atomFeed10.Save(Response.OutputStream);
							break;
						
						case "AtomFeed03":
							AtomFeed03 atomFeed03
                                = (AtomFeed03) objFeed;
							atomFeed03.Save(Response.OutputStream);
							break;
						
						default:
							break;                    
					}
                    
				}
				catch (Exception Ex)
				{
					Response.Write(Ex.Message);
				}
			}
		}
		protected override void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}
		private void InitializeComponent()
		{

		}
	}
}
