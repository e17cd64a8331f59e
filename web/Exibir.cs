/*
 * Code-behind for a page that declares a Repeater and a SqlDataSource; its only server code is the
 * return button, which sends the user back to Default.aspx.
 */
namespace Album_Fotos {
    using System;
    using System.Data.SqlClient;
    
    
    public class Exibir : System.Web.UI.Page {
        
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        
        protected System.Web.UI.WebControls.Repeater Repeater1;
        
        protected System.Web.UI.WebControls.SqlDataSource SqlDataSource1;
        
        protected System.Web.UI.WebControls.Button btnRetornar;
        
        protected void btnRetornar_Click(object sender, EventArgs e) {
            // Response.Redirect ends the current response by default, so nothing after this runs.
            Response.Redirect("Default.aspx");
        }
    }
}
