/*
 * Code-behind for a page whose empty Page_Load adds no server-side behaviour.
 */
namespace Album_Fotos {
    using System;
    using System.Data.SqlClient;
    
    
    public class About : System.Web.UI.Page {
        
        protected void Page_Load(object sender, EventArgs e) {
        }
    }
}
