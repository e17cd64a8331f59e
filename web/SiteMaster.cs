/*
 * Master page declaring the head and main placeholders and the navigation menu; Page_Load is
 * empty, so it adds no server-side behaviour.
 */
namespace Album_Fotos {
    using System;
    using System.Data.SqlClient;
    
    
    public class SiteMaster : System.Web.UI.MasterPage {
        
        protected System.Web.UI.WebControls.ContentPlaceHolder HeadContent;
        
        protected System.Web.UI.WebControls.Menu NavigationMenu;
        
        protected System.Web.UI.WebControls.ContentPlaceHolder MainContent;
        
        protected void Page_Load(object sender, EventArgs e) {
        }
    }
}
