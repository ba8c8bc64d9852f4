/*
 * Web page that loads an Atom 0.3 or 1.0 feed from an address picked in a list or typed in a box,
 * and shows it in two three-column grids: one for the feed's own elements and one for its first
 * entry. btnLoad_Click loads the feed, picks DisplayFeed03 and DisplayEntry03 or DisplayFeed10 and
 * DisplayEntry10 by version, and binds each table right after it is built. These methods share one
 * DataTable and its three column fields through insertDataRow, so a DisplayFeed method must run
 * before the matching DisplayEntry method, which clears and refills that same table. Values pass
 * through XMLEncoding or HttpUtility.HtmlEncode before display, and dates through ParseDate. Any
 * exception hides the grids and puts its message in an error label.
 */
namespace Samples.Atom {
    using System;
    using System.Data;
    using System.Xml;
    using System.Web;
    using System.Web.Security;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    using Web20Tools.ExceptionFramework;
    using Web20Tools.Feed.Atom;

    /// <summary>
    /// The protected fields are the form's controls. The private fields carry the table being built
    /// from a DisplayFeed method to the DisplayEntry method and insertDataRow. ASP.NET creates a
    /// new page object for each request, so these fields only hold data within one request.
    /// </summary>
    public class AtomLoad : System.Web.UI.Page {
        /// <summary>
        /// Every caption, message and list address is looked up by key in the
        /// Samples.SamplesResource resources embedded in this assembly. GetString returns null for
        /// a key that is not there.
        /// </summary>
        private System.Resources.ResourceManager stringManager = new System.Resources.ResourceManager("Samples.SamplesResource", System.Reflection.Assembly.GetExecutingAssembly());
        protected System.Web.UI.HtmlControls.HtmlForm Form1;
        protected System.Web.UI.WebControls.RadioButton rdSelectUrl;
        protected System.Web.UI.WebControls.DropDownList ddlURL;
        protected System.Web.UI.WebControls.RadioButton rdEnterUrl;
        protected System.Web.UI.WebControls.TextBox txtURL;
        protected System.Web.UI.WebControls.Button btnLoad;
        protected System.Web.UI.WebControls.Label lblMsg;
        protected System.Web.UI.WebControls.Label lblFeed;
        protected System.Web.UI.WebControls.DataGrid dgAtomFeed;
        protected System.Web.UI.WebControls.Label lblEntry;
        protected System.Web.UI.WebControls.DataGrid dgEntry;
        /// <summary>
        /// hlViewError and lblError are filled together only on failure: the link gets a caption
        /// and "#" as its target, and the label gets the exception message. On success both are set
        /// to the blank resource string.
        /// </summary>
        protected System.Web.UI.WebControls.HyperLink hlViewError;
        protected System.Web.UI.WebControls.Label lblError;
        protected Web20Tools.Feed.Atom.AtomFeed03 feed03;
        /// <summary>
        /// colTag, colAttribute and colValue are replaced on each DisplayFeed call together with
        /// dtAtomFeeds, so they belong to the current table. insertDataRow writes cells through
        /// these column objects; dr only holds the row it is filling.
        /// </summary>
        private System.Data.DataColumn colAttribute;
        private System.Data.DataColumn colValue;
        private System.Data.DataColumn colTag;
        private System.Data.DataRow dr;
        protected System.Web.UI.HtmlControls.HtmlAnchor lnk;
        /// <summary>
        /// Created by DisplayFeed03 or DisplayFeed10, then cleared and refilled by the matching
        /// DisplayEntry method. It is null until a DisplayFeed method has run, and insertDataRow or
        /// a DisplayEntry method would then throw.
        /// </summary>
        private System.Data.DataTable dtAtomFeeds;

                /// <summary>
                /// Sets up the first view only. On postbacks the controls keep their state from the
                /// previous response, and filling the list again would add its two addresses a
                /// second time.
                /// </summary>
                protected void Page_Load(object sender, System.EventArgs e) {
            
            if(!(IsPostBack)) {
                fillURLs();               
                //Initialize the controls
                txtURL.Enabled = false;
                // Dropdown mode is the starting state: the text box is disabled and holds the
                // starting resource text, and both grid captions are blank.
                txtURL.Text = stringManager.GetString("strHttp");
                rdSelectUrl.Checked = true;
                lblFeed.Text = stringManager.GetString("strBlank");
                lblEntry.Text = stringManager.GetString("strBlank");                
                //Atach client-side JavaScript handlers to RadioButton controls
                rdSelectUrl.Attributes.Add("OnClick", "return EnableDiableURLControls();");
                rdEnterUrl.Attributes.Add("OnClick", "return EnableDiableURLControls();");
                hlViewError.Attributes.Add("OnClick", "return ShowError();");
                btnLoad.Attributes.Add("OnClick", "return checkURL();");
            }
        }
        
        #region Web Form Designer generated code
        /// <summary>
        /// InitializeComponent runs before base.OnInit, so the grid ItemCreated handlers and
        /// Page_Load are attached before the page raises its events.
        /// </summary>
        override protected void OnInit(EventArgs e) {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }
        
        /// <summary>
        ///      Required method for Designer support - do not modify
        ///      the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {   
            this.dgAtomFeed.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgAtomFeed_ItemCreated);
            this.dgEntry.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgEntry_ItemCreated);
            this.Load += new System.EventHandler(this.Page_Load);
        }
        #endregion
        
        /// <summary>
        /// Loads the chosen feed, fills both grids and resets the status texts, or on any exception
        /// shows the error view. One table serves both grids in turn, so each DataBind must follow
        /// its own Display call before the next Display call runs.
        /// </summary>
        protected void btnLoad_Click(object sender, System.EventArgs e) {
            // Keeps the client check on the button in the response to this postback as well.
            btnLoad.Attributes.Add("OnClick", "return checkURL();");
            
            try {
                //Binding logic
                License.LoadLicense();
                AtomFeed atomFeed;
                // The radio buttons choose the source. A failed Load jumps straight to the catch
                // blocks, so the enabled states set after each Load call are only applied on
                // success.
                if(rdSelectUrl.Checked) {
                    
                    atomFeed = AtomFeed.Load(ddlURL.SelectedValue);                    
                    ddlURL.Enabled = true;                    
                    txtURL.Enabled = false;
                    txtURL.Text = stringManager.GetString("strHttp");
                } else {
                    
                    //If the entered URL has neither http:// nor https:// prepend http://
                    if(!txtURL.Text.ToUpper().StartsWith(("http://").ToUpper()) && !txtURL.Text.ToUpper().StartsWith(("https://").ToUpper())) {
                        txtURL.Text = "http://" + txtURL.Text;
                    }
                    
                    atomFeed = AtomFeed.Load(txtURL.Text);                    
                    txtURL.Enabled = true;
                    ddlURL.Enabled = false;                    
                }
                
                // Only the two known versions bind the grids. Any other version leaves both
                // unbound, yet the captions below are still set and the grids made visible.
                switch(atomFeed.Version) {
                    case AtomVersion.Atom03:
                        dgAtomFeed.DataSource = DisplayFeed03((AtomFeed03)atomFeed);
                        dgAtomFeed.DataBind();
                        // DisplayEntry03 clears the same table object that DisplayFeed03 returned,
                        // so dgAtomFeed must be bound before this call. Binding it afterwards
                        // would show the entry rows in the feed grid. The 1.0 case below keeps the
                        // same order for the same reason.
                        dgEntry.DataSource = DisplayEntry03((AtomFeed03)atomFeed);
                        dgEntry.DataBind();
                        break;
                    case AtomVersion.Atom10:
                        dgAtomFeed.DataSource = DisplayFeed10((AtomFeed10)atomFeed);
                        dgAtomFeed.DataBind();
                        dgEntry.DataSource = DisplayEntry10((AtomFeed10)atomFeed);
                        dgEntry.DataBind();
                        break;
                }
                
                
                lblFeed.Text = stringManager.GetString("strFeedGridTitle");
                lblEntry.Text = stringManager.GetString("strEntryGridTitle");                
                // The grids are made visible here because a failed load hides them.
                dgAtomFeed.Visible = true;
                dgEntry.Visible = true;
                lblMsg.Text = stringManager.GetString("strBlank");
                hlViewError.Text = stringManager.GetString("strBlank");
                hlViewError.NavigateUrl = stringManager.GetString("strBlank");
                lblError.Text = stringManager.GetString("strBlank");
                // Writes a client script that moves the browser to the page's "bm" anchor after a
                // successful load.
                Response.Write("<script language=javascript>window.navigate('#bm');</script>");                    
            
            } catch(AtomReaderException xe) {
                // Every failure path resets the input to dropdown mode, hides both grids, and
                // shows the view-error link with the exception message in lblError. Only the text
                // in lblMsg differs between the catch blocks.
                txtURL.Enabled = false;
                txtURL.Text = stringManager.GetString("strHttp");
                rdSelectUrl.Checked = true;
                rdEnterUrl.Checked = false;
                // A reader error whose message exactly equals the unlicensed resource string shows
                // the license message. Any other wording gets the generic reading-error text.
                if(xe.Message == stringManager.GetString("strUnlicensed")) {
                    lblMsg.Text = stringManager.GetString("strLicenseException");
                } else {
                    lblMsg.Text = stringManager.GetString("strErrorReading");
                }
                lblFeed.Text = stringManager.GetString("strBlank");
                lblEntry.Text = stringManager.GetString("strBlank");
                dgAtomFeed.Visible = false;
                dgEntry.Visible = false;                
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = xe.Message;
            } catch(InvalidLicenseException xe) {
                // The two license exception types get their own captions. These catches come
                // before the general Exception catch, which would otherwise take them.
                txtURL.Enabled = false;
                txtURL.Text = stringManager.GetString("strHttp");
                rdSelectUrl.Checked = true;
                rdEnterUrl.Checked = false;
                lblMsg.Text = stringManager.GetString("strLicenseException");
                lblFeed.Text = stringManager.GetString("strBlank");
                lblEntry.Text = stringManager.GetString("strBlank");
                dgAtomFeed.Visible = false;
                dgEntry.Visible = false;
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = xe.Message;
            } catch(InvalidLicenseInfoException xe) {
                txtURL.Enabled = false;
                txtURL.Text = stringManager.GetString("strHttp");
                rdSelectUrl.Checked = true;
                rdEnterUrl.Checked = false;
                lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo");
                lblFeed.Text = stringManager.GetString("strBlank");
                lblEntry.Text = stringManager.GetString("strBlank");
                dgAtomFeed.Visible = false;
                dgEntry.Visible = false;
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = xe.Message;
            }  catch(Exception xe) {
                // Any other exception, including one thrown while building or binding the tables,
                // gets the generic reading message.
                txtURL.Enabled = false;
                txtURL.Text = stringManager.GetString("strHttp");
                rdSelectUrl.Checked = true;
                rdEnterUrl.Checked = false;
                lblMsg.Text = stringManager.GetString("strErrorReading");
                lblFeed.Text = stringManager.GetString("strBlank");
                lblEntry.Text = stringManager.GetString("strBlank");
                dgAtomFeed.Visible = false;
                dgEntry.Visible = false;                
                hlViewError.Text = stringManager.GetString("strViewError");
                hlViewError.NavigateUrl = "#";
                lblError.Text = xe.Message;                
            }            
                        
        }//End btnLoad_Click event
                
        /// <summary>
        /// Builds the feed grid's table for an Atom 0.3 feed. Each row is (element, attribute,
        /// value). An element row names the element in the first column, and the rows after it with
        /// an empty first column are that element's attributes or parts. Values are decoded and
        /// HTML-encoded by XMLEncoding and are never cut to a length.
        /// </summary>
        public DataTable DisplayFeed03(AtomFeed03 feed03) {
            dtAtomFeeds = new DataTable();
            // An invariant locale keeps the table's culture-sensitive behaviour, such as string
            // comparison and sorting, the same on every server.
            dtAtomFeeds.Locale = System.Globalization.CultureInfo.InvariantCulture;
            // The column names carry bold markup. insertDataRow reaches the cells through these
            // column objects, not by name.
            colTag = new DataColumn("<b>Elements</b>", Type.GetType("System.String"));
            dtAtomFeeds.Columns.Add(colTag);
            colAttribute = new DataColumn("<b>Attributes</b>", Type.GetType("System.String"));
            dtAtomFeeds.Columns.Add(colAttribute);
            colValue = new DataColumn("<b>Value</b>", Type.GetType("System.String"));
            dtAtomFeeds.Columns.Add(colValue);
            // The version and namespace rows are fixed for this format and are always the first
            // two rows of the table.
            insertDataRow("", "Version", "Atom 0.3");
            insertDataRow("", "xmlns", "http://purl.org/atom/ns#");
                        
            
            
            // At most one namespace row is added. The feed's first extra element is used if there
            // is one; only when the feed has none are the entries searched.
            if(feed03.AdditionalElements.Count > 0) {
           
            
                ScopedElement se = feed03.AdditionalElements[0];
                insertDataRow("", "xmlns " + se.NamespacePrefix, XMLEncoding(se.NamespaceUri.AbsoluteUri));
                
                
                
            } else {
                
                foreach(AtomEntry03 entry in feed03.Entries) {
                    
                    if(entry.AdditionalElements.Count > 0) {
                   
                        ScopedElement se = entry.AdditionalElements[0];
                        // The search stops at the first entry that has extra elements. If that
                        // entry's first element has an empty namespace address, no namespace row
                        // is added, even when a later entry has a usable one.
                        if(se.NamespaceUri.AbsoluteUri.Length <= 0) {
                            break;
                            
                        }
                        insertDataRow("", "xmlns " + se.NamespacePrefix, XMLEncoding(se.NamespaceUri.AbsoluteUri));
                        break;

                    }
                }
                
            }//end (feed03.AdditionalElements.Count > 0)
            
            
            // Optional values are compared with the library defaults. A value equal to its default
            // is treated as absent and gets no row.
            if(feed03.XmlLang != DefaultValues.Language) {
                insertDataRow("", "Xml Language", Utility.ParseLanguage(feed03.XmlLang));
            }
            if(feed03.Title.Content.Length > 0) {
                insertDataRow("Title", "", XMLEncoding(feed03.Title.Content));
            }
            
            if(feed03.Title.Mode != DefaultValues.Mode) {
                insertDataRow("", "Mode", feed03.Title.Mode.ToString());
            }
            
            if(feed03.Title.Type != DefaultValues.MediaType) {
                insertDataRow("", "Type", Utility.ParseMediaType(feed03.Title.Type));
            }
            
            // Each link always gets Rel and Type rows. Href is left out when it equals the default
            // feed address, and Title is left out when it is empty.
            foreach(AtomLink link in feed03.Links) {
                insertDataRow("Link", "", "");
                insertDataRow("", "Rel", Utility.ParseRelationship(link.Rel));
                insertDataRow("", "Type", Utility.ParseMediaType(link.Type));
                if(link.HRef != DefaultValues.FeedUri) {
                    insertDataRow("", "Href", XMLEncoding(link.HRef.AbsoluteUri));
                }
                if(link.Title.Length > 0) {
                    insertDataRow("", "Title", XMLEncoding(link.Title));
                }
            }
            
            // A 0.3 feed has a single author, so there is no loop here, unlike for the
            // contributors below.
            if(feed03.Author != null) {
                insertDataRow("Author", "", "");
                if(feed03.Author.Name.Length > 0) {
                    insertDataRow("", "Name", XMLEncoding(feed03.Author.Name));
                }
                if(feed03.Author.Url != DefaultValues.FeedUri) {
                    insertDataRow("", "Url", XMLEncoding(feed03.Author.Url.AbsoluteUri));
                }
                if(feed03.Author.Email.Length > 0) {
                    insertDataRow("", "Email", XMLEncoding(feed03.Author.Email));
                }
            }
            
            if(feed03.Contributors != null) {
                foreach(AtomPersonConstruct personConstruct in feed03.Contributors) {
                    insertDataRow("Contributor", "", "");
                    if(personConstruct.Name.Length > 0) {
                        insertDataRow("", "Name", XMLEncoding(personConstruct.Name));
                    }
                    if(personConstruct.Url != DefaultValues.FeedUri) {
                        insertDataRow("", "Url", XMLEncoding(personConstruct.Url.AbsoluteUri));
                    }
                    if(personConstruct.Email.Length > 0) {
                        insertDataRow("", "Email", XMLEncoding(personConstruct.Email));
                    }
                }
            }
            
            if(feed03.Id != DefaultValues.FeedUri) {
                insertDataRow("Id", "", XMLEncoding(feed03.Id.AbsoluteUri));
            }
            
            if(feed03.Copyright != null) {
                if(feed03.Copyright.Content.Length > 0) {
                    insertDataRow("Copyright", "", XMLEncoding(feed03.Copyright.Content));
                }
                if(feed03.Copyright.Mode != DefaultValues.Mode) {
                    insertDataRow("", "Mode", feed03.Copyright.Mode.ToString());
                }
            }
            
            if(feed03.Info != null) {
                insertDataRow("Info", "", XMLEncoding(feed03.Info.Content));
                if(feed03.Info.Mode != DefaultValues.Mode) {
                    insertDataRow("", "Mode", feed03.Info.Mode.ToString());
                }
                if(feed03.Info.Type != DefaultValues.MediaType) {
                    insertDataRow("", "Type", Utility.ParseMediaType(feed03.Info.Type));
                }
            }
            
            // Dates go through ParseDate, so the value is in sortable form followed by "Z" or the
            // offset.
            if(feed03.Modified != null) {
                insertDataRow("Modified", "", ParseDate(feed03.Modified));
            }
            
            if(feed03.Tagline != null) {
                if(feed03.Tagline.Content.Length > 0) {
                    insertDataRow("TagLine", "", XMLEncoding(feed03.Tagline.Content));
                }
                if(feed03.Tagline.Mode != DefaultValues.Mode) {
                    insertDataRow("", "Mode", feed03.Tagline.Mode.ToString());
                }
                if(feed03.Tagline.Type != DefaultValues.MediaType) {
                    insertDataRow("", "Type", Utility.ParseMediaType(feed03.Tagline.Type));
                }
            }
            
                
            return dtAtomFeeds;
        }//End of function DisplayFeed03
        
        /// <summary>
        /// Builds the feed grid's table for an Atom 1.0 feed, with the same row layout and default
        /// checks as DisplayFeed03. It adds the 1.0 fields: categories, several authors, link
        /// language and length, icon, logo, rights, updated and subtitle.
        /// </summary>
        public DataTable DisplayFeed10(AtomFeed10 feed10) {
            dtAtomFeeds = new DataTable();
            dtAtomFeeds.Locale = System.Globalization.CultureInfo.InvariantCulture;
            colTag = new DataColumn("<b>Elements</b>", Type.GetType("System.String"));
            dtAtomFeeds.Columns.Add(colTag);
            colAttribute = new DataColumn("<b>Attributes</b>", Type.GetType("System.String"));
            dtAtomFeeds.Columns.Add(colAttribute);
            colValue = new DataColumn("<b>Value</b>", Type.GetType("System.String"));
            dtAtomFeeds.Columns.Add(colValue);
            insertDataRow("", "Version", "Atom 1.0");
            insertDataRow("", "xmlns", "http://www.w3.org/2005/Atom");
            if(feed10.XmlLang != DefaultValues.Language) {
                insertDataRow("", "Xml Language", Utility.ParseLanguage(feed10.XmlLang));
            }
            
            if(feed10.AdditionalElements.Count > 0) {
           
            
                ScopedElement se = feed10.AdditionalElements[0];
                insertDataRow("", "xmlns " + se.NamespacePrefix, XMLEncoding(se.NamespaceUri.AbsoluteUri));
                
                
                
            } else {
                
                foreach(AtomEntry10 entry in feed10.Entries) {
                    
                    if(entry.AdditionalElements.Count > 0) {
                   
                        ScopedElement se = entry.AdditionalElements[0];
                        if(se.NamespaceUri.AbsoluteUri.Length <= 0) {
                            break;
                            
                        }
                        insertDataRow("", "xmlns:" + se.NamespacePrefix, XMLEncoding(se.NamespaceUri.AbsoluteUri));
                        break;

                    }
                }
                
            }//end (feed10.AdditionalElements.Count > 0)
            
            if(feed10.Title.Content.Length > 0) {
                insertDataRow("Title", "", XMLEncoding(feed10.Title.Content));
            }
            if(feed10.Title.Type != DefaultValues.MediaType) {
                insertDataRow("", "Type", Utility.ParseMediaType(feed10.Title.Type));
            }
            if(feed10.Title.Mode != DefaultValues.Mode) {
                insertDataRow("", "Mode", feed10.Title.Mode.ToString());
            }
            // Every category gets Term, Label and Scheme rows, even when they are empty.
            if(feed10.Categories != null) {
                foreach(AtomCategoryConstruct categoryConstruct in feed10.Categories) {
                    insertDataRow("Category", "", "");
                    insertDataRow("", "Term", XMLEncoding(categoryConstruct.Term));
                    insertDataRow("", "Label", XMLEncoding(categoryConstruct.Label));
                    insertDataRow("", "Scheme", XMLEncoding(categoryConstruct.Scheme.AbsoluteUri));
                }
            }
            if(feed10.Links != null) {
                foreach(AtomLink link in feed10.Links) {
                    insertDataRow("Link", "", "");
                    insertDataRow("", "Rel", Utility.ParseRelationship(link.Rel));
                    insertDataRow("", "Type", Utility.ParseMediaType(link.Type));
                    if(link.HRef != DefaultValues.FeedUri) {
                        insertDataRow("", "Href", XMLEncoding(link.HRef.AbsoluteUri));
                    }
                    if(link.HrefLang != DefaultValues.Language) {
                        insertDataRow("", "HrefLang", Utility.ParseLanguage(link.HrefLang));
                    }
                    // A link length of -1 means no length was given, and no Length row is written.
                    if(link.Length != -1) {
                        insertDataRow("", "Length", link.Length.ToString());
                    }
                    if(link.Title.Length > 0) {
                        insertDataRow("", "Title", XMLEncoding(link.Title));
                    }
                }
            }
            if(feed10.Authors != null) {
                foreach(AtomPersonConstruct author in feed10.Authors) {
                    insertDataRow("Author", "", "");
                    if(author.Name.Length > 0) {
                        insertDataRow("", "Name", XMLEncoding(author.Name));
                    }
                    if(author.Uri != DefaultValues.FeedUri) {
                        insertDataRow("", "Uri", XMLEncoding(author.Uri.AbsoluteUri));
                    }
                    // Both branches write the same row, so any non-empty email gives one Email row
                    // whatever its length. The 45 only decides which branch runs.
                    if(author.Email.Length >= 45) {
                        insertDataRow("", "Email", XMLEncoding(author.Email));
                    } else if(author.Email.Length > 0) {
                        insertDataRow("", "Email", XMLEncoding(author.Email));
                    }
                }
            }
            if(feed10.Contributors != null) {
                foreach(AtomPersonConstruct contributor in feed10.Contributors) {
                    insertDataRow("Contributor", "", "");
                    if(contributor.Name.Length > 0) {
                        insertDataRow("", "Name", XMLEncoding(contributor.Name));
                    }
                    if(contributor.Uri != DefaultValues.FeedUri) {
                        insertDataRow("", "Uri", XMLEncoding(contributor.Uri.AbsoluteUri));
                    }
                    if(contributor.Email.Length > 0) {
                        insertDataRow("", "Email", XMLEncoding(contributor.Email));
                    }
                }
            }
            if(feed10.Id != DefaultValues.FeedUri) {
                insertDataRow("Id", "", XMLEncoding(feed10.Id.AbsoluteUri));
            }
            // Icon and logo rows need both the object and non-empty content.
            if(feed10.Icon != null) {
                if(feed10.Icon.Content.Length > 0) {
                    insertDataRow("Icon", "", XMLEncoding(feed10.Icon.Content));
                }
            }
            if(feed10.Logo != null) {
                if(feed10.Logo.Content.Length > 0) {
                    insertDataRow("Logo", "", XMLEncoding(feed10.Logo.Content));
                }
            }
            if(feed10.Rights != null) {
                if(feed10.Rights.Content.Length > 0) {
                    insertDataRow("Rights", "", XMLEncoding(feed10.Rights.Content));
                }
                if(feed10.Rights.Mode != DefaultValues.Mode) {
                    insertDataRow("", "Mode", feed10.Rights.Mode.ToString());
                }
                if(feed10.Rights.Type != DefaultValues.MediaType) {
                    insertDataRow("", "Type", Utility.ParseMediaType(feed10.Rights.Type));
                }
            }
            
            if(feed10.Updated != null) {
                insertDataRow("Updated", "", ParseDate(feed10.Updated));
            }
            
            if(feed10.Subtitle != null) {
                if(feed10.Subtitle.Content.Length > 0) {
                    insertDataRow("SubTitle", "", XMLEncoding(feed10.Subtitle.Content));
                }
                if(feed10.Subtitle.Mode != DefaultValues.Mode) {
                    insertDataRow("", "Mode", feed10.Subtitle.Mode.ToString());
                }
                if(feed10.Subtitle.Type != DefaultValues.MediaType) {
                    insertDataRow("", "Type", Utility.ParseMediaType(feed10.Subtitle.Type));
                }
            }
            return dtAtomFeeds;
            
        }//End of function DisplayFeed10
        
        /// <summary>
        /// Fills the entry grid's table with the first entry of a 0.3 feed. It reuses the
        /// DisplayFeed03 table: Clear drops the feed rows but keeps the three columns that
        /// insertDataRow needs. The break at the end of the loop body means only the first entry is
        /// shown, and a feed with no entries gives an empty table. Calling this before
        /// DisplayFeed03 would throw, because the table would still be null.
        /// </summary>
        private DataTable DisplayEntry03(AtomFeed03 feed03) {
            dtAtomFeeds.Clear();
            foreach(AtomEntry03 entry in feed03.Entries) {
                if(entry.Title.Content.Length > 0) {
                    insertDataRow("Title", "", XMLEncoding(entry.Title.Content));
                }
                if(entry.Title.Mode != DefaultValues.Mode) {
                    insertDataRow("", "Mode", entry.Title.Mode.ToString());
                }
                if(entry.Title.Type != DefaultValues.MediaType) {
                    insertDataRow("", "Type", Utility.ParseMediaType(entry.Title.Type));
                }
                if(entry.Links != null) {
                    foreach(AtomLink link in entry.Links) {
                        insertDataRow("Link", "", "");
                        insertDataRow("", "Rel", Utility.ParseRelationship(link.Rel));
                        insertDataRow("", "Type", Utility.ParseMediaType(link.Type));
                        if(link.HRef != DefaultValues.FeedUri) {
                            insertDataRow("", "Href", XMLEncoding(link.HRef.AbsoluteUri));
                        }
                        
                        if(link.Title.Length > 0) {
                            insertDataRow("", "Title", XMLEncoding(link.Title));
                        }
                    }
                }
                if(entry.Author != null) {
                    insertDataRow("Author", "", "");
                    if(entry.Author.Name.Length > 0) {
                        insertDataRow("", "Name", XMLEncoding(entry.Author.Name));
                    }
                    if(entry.Author.Uri != DefaultValues.FeedUri) {
                        insertDataRow("", "Url", XMLEncoding(entry.Author.Url.AbsoluteUri));
                    }
                    if(entry.Author.Email.Length > 0) {
                        insertDataRow("", "Email", XMLEncoding(entry.Author.Email));
                    }
                }
                if(entry.Contributors != null) {
                    foreach(AtomPersonConstruct personConstruct in entry.Contributors) {
                        insertDataRow("Contribute", "", "");
                        if(personConstruct.Name.Length > 0) {
                            insertDataRow("", "Name", XMLEncoding(personConstruct.Name));
                        }
                        if(personConstruct.Url != DefaultValues.FeedUri) {
                            insertDataRow("", "Url", XMLEncoding(personConstruct.Url.AbsoluteUri));
                        }
                        if(personConstruct.Email.Length > 0) {
                            insertDataRow("", "Email", XMLEncoding(personConstruct.Email));
                        }
                    }
                }
                // An Id row needs the Id to differ from the default address and to have non-empty
                // text.
                if(entry.Id != DefaultValues.FeedUri && entry.Id.AbsoluteUri.Length > 0) {
                    insertDataRow("Id", "", XMLEncoding(entry.Id.AbsoluteUri));
                }
                if(entry.Modified != null) {
                    insertDataRow("Modified", "", ParseDate(entry.Modified));
                }
                if(entry.Issued != null) {
                    insertDataRow("Issued", "", ParseDate(entry.Issued));
                }
                if(entry.Created != null) {
                    insertDataRow("Created", "", ParseDate(entry.Created));
                }
                if(entry.Summary != null) {
                    if(entry.Summary.Content.Length > 0) {
                        insertDataRow("Summary", "", XMLEncoding(entry.Summary.Content));
                    }
                    if(entry.Summary.Type != DefaultValues.MediaType) {
                        insertDataRow("", "Type", Utility.ParseMediaType(entry.Summary.Type));
                    }
                    if(entry.Summary.Mode != DefaultValues.Mode) {
                        insertDataRow("", "Mode", entry.Summary.Mode.ToString());
                    }
                }
                // Each content gets a Content row even when its text is empty. Type and Mode rows
                // follow when they differ from the defaults.
                if(entry.Contents != null) {
                    foreach(AtomContent content in entry.Contents) {
                        insertDataRow("Content", "", XMLEncoding(content.Content));
                        if(content.Type != DefaultValues.MediaType) {
                            insertDataRow("", "Type", Utility.ParseMediaType(content.Type));
                        }
                        if(content.Mode != DefaultValues.Mode) {
                            insertDataRow("", "Mode", content.Mode.ToString());
                        }
                    }
                }
                // Extra elements become rows only when they have both a prefix and content. The
                // attribute column shows "prefix:localname" and the value column shows the
                // content.
                if(entry.AdditionalElements != null) {
                    foreach(ScopedElement se in entry.AdditionalElements) {
                        if(se.NamespacePrefix.Length > 0 && se.Content.Length > 0) {
                            insertDataRow("", XMLEncoding(se.NamespacePrefix) + ":" + se.LocalName, XMLEncoding(se.Content));
                        }
                    }
                }
                
                // Leaves the loop after the first entry.
                break;
            }
            
            return dtAtomFeeds; 
        }//End of function DisplayEntry03
        
        /// <summary>
        /// Fills the entry grid's table with the first entry of a 1.0 feed. It reuses the
        /// DisplayFeed10 table in the same way, needs the same call order, and stops after one
        /// entry like DisplayEntry03.
        /// </summary>
        private DataTable DisplayEntry10(AtomFeed10 feed10) {
            dtAtomFeeds.Clear();
            foreach(AtomEntry10 entry in feed10.Entries) {
                if(entry.Title.Content.Length > 0) {
                    insertDataRow("Title", "", XMLEncoding(entry.Title.Content));
                }
                if(entry.Title.Mode != DefaultValues.Mode) {
                    insertDataRow("", "Mode", entry.Title.Mode.ToString());
                }
                if(entry.Title.Type != DefaultValues.MediaType) {
                    insertDataRow("", "Type", Utility.ParseMediaType(entry.Title.Type));
                }
                foreach(AtomLink link in entry.Links) {
                    insertDataRow("Link", "", "");
                    insertDataRow("", "Rel", Utility.ParseRelationship(link.Rel));
                    insertDataRow("", "Type", Utility.ParseMediaType(link.Type));
                    if(link.HRef != DefaultValues.FeedUri) {
                        insertDataRow("", "Href", XMLEncoding(link.HRef.AbsoluteUri));
                    }
                    if(link.Title.Length > 0) {
                        insertDataRow("", "Title", XMLEncoding(link.Title));
                    }
                    if(link.Length != -1) {
                        insertDataRow("", "Length", link.Length.ToString());
                    }
                    if(link.HrefLang != DefaultValues.Language) {
                        insertDataRow("", "Launguage", Utility.ParseLanguage(link.HrefLang));
                    }
                }
                if(entry.Categories != null) {
                    foreach(AtomCategoryConstruct cc in entry.Categories) {
                        insertDataRow("Category", "", "");
                        if(cc.Term.Length > 0) {
                            // Term, label, contributor name and source rights go through
                            // HtmlEncode alone, without XMLEncoding's entity decoding and
                            // trimming. A term "&amp;" therefore shows as the five characters
                            // "&amp;", while XMLEncoding would show it as "&"; outer spaces are
                            // kept.
                            insertDataRow("", "Term", HttpUtility.HtmlEncode(cc.Term));
                        }
                        if(cc.Scheme != DefaultValues.FeedUri) {
                            insertDataRow("", "Scheme", XMLEncoding(cc.Scheme.AbsoluteUri));
                        }
                        if(cc.Label.Length > 0) {
                            insertDataRow("", "Label", HttpUtility.HtmlEncode(cc.Label));
                        }
                    }
                }
                if(entry.Authors != null) {
                    foreach(AtomPersonConstruct personConstruct in entry.Authors) {
                        insertDataRow("Author", "", "");
                        if(personConstruct.Name.Length > 0) {
                            insertDataRow("", "Name", XMLEncoding(personConstruct.Name));
                        }
                        if(personConstruct.Uri != DefaultValues.FeedUri) {
                            insertDataRow("", "Uri", XMLEncoding(personConstruct.Uri.AbsoluteUri));
                        }
                        if(personConstruct.Email.Length > 0) {
                            insertDataRow("", "Email", XMLEncoding(personConstruct.Email));
                        }
                    }
                }
                if(entry.Contributors != null) {
                    foreach(AtomPersonConstruct personConstruct in entry.Contributors) {
                        insertDataRow("Contribute", "", "");
                        if(personConstruct.Name.Length > 0) {
                            insertDataRow("", "Name", HttpUtility.HtmlEncode(personConstruct.Name));
                        }
                        if(personConstruct.Uri != DefaultValues.FeedUri) {
                            insertDataRow("", "Url", XMLEncoding(personConstruct.Uri.AbsoluteUri));
                        }
                        if(personConstruct.Email.Length > 0) {
                            insertDataRow("", "Email", XMLEncoding(personConstruct.Email));
                        }
                    }
                }
                if(entry.Updated != null) {
                    insertDataRow("Updated", "", ParseDate(entry.Updated));
                }
                if(entry.Id != DefaultValues.FeedUri && entry.Id.AbsoluteUri.Length > 0) {
                    insertDataRow("Id", "", XMLEncoding(entry.Id.AbsoluteUri));
                }
                if(entry.Published != null) {
                    insertDataRow("Published", "", ParseDate(entry.Published));
                }
                if(entry.Summary != null) {
                    // Summary gets a row whenever the object exists, even with empty content.
                    // Content below needs non-empty text, and only then adds its Type and Mode
                    // rows.
                    insertDataRow("Summary", "", XMLEncoding(entry.Summary.Content));
                    if(entry.Summary.Type != DefaultValues.MediaType) {
                        insertDataRow("", "Type", Utility.ParseMediaType(entry.Summary.Type));
                    }
                    if(entry.Summary.Mode != DefaultValues.Mode) {
                        insertDataRow("", "Mode", entry.Summary.Mode.ToString());
                    }
                }
                if(entry.Content.Content.Length > 0) {
                    insertDataRow("Content", "", XMLEncoding(entry.Content.Content));
                    if(entry.Content.Type != DefaultValues.MediaType) {
                        insertDataRow("", "Type", Utility.ParseMediaType(entry.Content.Type));
                    }
                    if(entry.Content.Mode != DefaultValues.Mode) {
                        insertDataRow("", "Mode", entry.Content.Mode.ToString());
                    }
                }
                if(entry.Rights != null) {
                    if(entry.Rights.Content.Length > 0) {
                        insertDataRow("Rights", "", XMLEncoding(entry.Rights.Content));
                    }
                }
                // Each source adds a Source element row followed by its parts. Id needs an address
                // that differs from the default and is not empty.
                if(entry.Source != null) {
                    foreach(AtomSourceConstruct source in entry.Source) {
                        insertDataRow("Source", "", "");
                        if(source.Id != DefaultValues.FeedUri && source.Id.AbsoluteUri.Length > 0) {
                            insertDataRow("", "Id", XMLEncoding(source.Id.AbsoluteUri));
                        }
                        if(source.Rights.Length > 0) {
                            insertDataRow("", "Rights", HttpUtility.HtmlEncode(source.Rights));
                        }
                        if(source.Title.Length > 0) {
                            insertDataRow("", "Title", XMLEncoding(source.Title));
                        }
                        // This test holds for every source, because a DateTime's text is never
                        // null, so each source gets an Updated row.
                        if(source.Updated.DateTime.ToString() != null) {
                            insertDataRow("", "Updated", ParseDate(source.Updated));
                        }
                    }
                }
                // Each extra element with a prefix and content adds two rows: first the encoded
                // prefix in the element column with the local name as value, then the encoded
                // content alone in the element column. Content over 45 characters takes the first
                // branch but writes the same rows, not cut.
                if(entry.AdditionalElements != null) {
                    foreach(ScopedElement se in entry.AdditionalElements) {
                        if(se.NamespacePrefix.Length > 0) {
                            if(se.Content.Length > 45) {
                                insertDataRow(XMLEncoding(se.NamespacePrefix), "", se.LocalName);
                                insertDataRow(XMLEncoding(se.Content), "", "");
                            } else if(se.Content.Length > 0) {
                                insertDataRow(XMLEncoding(se.NamespacePrefix), "", se.LocalName);
                                insertDataRow(XMLEncoding(se.Content), "", "");
                            }
                        }
                    }
                }
                
                
                break;
            }
            return dtAtomFeeds;

        }//End of function DisplayEntry10
        
        /// <summary>
        /// Styles only data rows (Item and AlternatingItem); header, footer and other item types
        /// keep the grid's own look. Widths of 15, 15 and 70 percent fill the row, and the fixed
        /// cell indexes rely on the three columns that every table here has.
        /// </summary>
        private void dgAtomFeed_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e) {
            
            if(e.Item.ItemType.Equals(ListItemType.Item) || e.Item.ItemType.Equals(ListItemType.AlternatingItem)) {
                e.Item.Cells[0].Width = Unit.Percentage(15);
                e.Item.Cells[0].BackColor = System.Drawing.Color.Cornsilk;
                e.Item.Cells[1].Width = Unit.Percentage(15);
                e.Item.Cells[1].ForeColor = System.Drawing.Color.Blue;
                e.Item.Cells[2].Width = Unit.Percentage(70);
                e.Item.Cells[2].ForeColor = System.Drawing.Color.Red;
            }
        }
        
        /// <summary>
        /// Gives the entry grid the same styling, so both grids line up column for column.
        /// </summary>
        private void dgEntry_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e) {
            if(e.Item.ItemType.Equals(ListItemType.Item) || e.Item.ItemType.Equals(ListItemType.AlternatingItem)) {
                e.Item.Cells[0].Width = Unit.Percentage(15);
                e.Item.Cells[0].BackColor = System.Drawing.Color.Cornsilk;
                e.Item.Cells[1].Width = Unit.Percentage(15);
                e.Item.Cells[1].ForeColor = System.Drawing.Color.Blue;
                e.Item.Cells[2].Width = Unit.Percentage(70);
                e.Item.Cells[2].ForeColor = System.Drawing.Color.Red;
            }
        }

        /// <summary>
        /// Each item's text and value are the same resource string. ddlURL.SelectedValue is passed
        /// straight to AtomFeed.Load, so these strings must be loadable addresses. Page_Load calls
        /// this on the first request only.
        /// </summary>
        private void fillURLs() {
            ddlURL.Items.Add(new ListItem(stringManager.GetString("strAtom03Url"), stringManager.GetString("strAtom03Url")));
            ddlURL.Items.Add(new ListItem(stringManager.GetString("strAtom10Url"), stringManager.GetString("strAtom10Url")));        
        }

        /// <summary>
        /// Decodes the five common entities, drops CR and LF, trims, then HTML-encodes the result
        /// for the grid. "&amp;amp;" is decoded last, so "&amp;amp;lt;" becomes "&amp;lt;", not
        /// "&lt;"; HtmlEncode then turns it into "&amp;amp;lt;", which the browser shows as
        /// "&amp;lt;". A null input gives an empty string, because a StringBuilder built from null
        /// is empty.
        /// </summary>
        private string XMLEncoding(string stitle) {
            System.Text.StringBuilder sxml;
            sxml = new System.Text.StringBuilder(stitle);
            sxml.Replace("&apos;", "'").Replace("&quot;", "\"").Replace("&lt;", "<").Replace("&gt;", ">").Replace("\n", "").Replace("\r", "").Replace("&amp;", "&");
            return HttpUtility.HtmlEncode(sxml.ToString().Trim());
        }
       
        /// <summary>
        /// Formats the date's DateTime in the sortable "s" pattern, followed by a zone. The zone is
        /// "Z" when the offset equals the library default, and otherwise the offset's text without
        /// its seconds.
        /// </summary>
        private string ParseDate(AtomDateConstruct dtDate) {
            string strSign = string.Empty;
        	
        	string strUtcOffset = string.Empty;
        	
            if(dtDate.UtcOffset == DefaultValues.UtcOffset) {                   
            	strUtcOffset = "Z";                	
            } else {
                // Drops the last three characters of the offset's text. "05:30:00" becomes
                // "05:30", and with the sign added below the result ends "+05:30"; "-08:00:00"
                // becomes "-08:00".
                strUtcOffset = dtDate.UtcOffset.ToString().Substring(0,dtDate.UtcOffset.ToString().Length - 3);

                strSign = "+";

			    // A negative offset's text already starts with "-", so the "+" is dropped to avoid
			    // "+-08:00".
			    if (strUtcOffset[0].Equals('-')) {

				    strSign = string.Empty;
			    }
            
            }
            
		    // The "s" pattern is the same in every culture, so passing the current culture does
		    // not change the text.
		    string strDateTime = dtDate.DateTime.ToString("s", System.Globalization.CultureInfo.CurrentCulture);

            return String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0}{1}{2}", strDateTime, strSign, strUtcOffset);
        }//End function .. ParseDate
        
        /// <summary>
        /// Appends one row to dtAtomFeeds, writing the cells through the column objects from the
        /// last DisplayFeed call. An empty string leaves that cell blank in the grid. A DisplayFeed
        /// method must have set the table and the columns first.
        /// </summary>
        private void insertDataRow(string strTag, string strAttribute, string strValue) {
            dr = dtAtomFeeds.NewRow();
            dr[colTag] = strTag;
            dr[colAttribute] = strAttribute;
            dr[colValue] = strValue;
            dtAtomFeeds.Rows.Add(dr);
        }// end of function .. insertDataRow
        
    }
}
