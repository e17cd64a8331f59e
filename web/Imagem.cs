/*
 * Sends one stored photo to the client. Page_Load looks up the Fotos row whose id comes from the
 * query string and writes its image bytes as the response body. TipoResposta sets the Content-Type
 * and lets through only non-SVG image types.
 */
namespace Album_Fotos {
    using System;
    using System.Configuration;
    using System.Data.SqlClient;
    using System.Data;
    
    
    public class Imagem : System.Web.UI.Page {
        
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        
        protected void Page_Load(object sender, EventArgs e) {
            // With no id in the query string, the page writes no image.
            if (string.IsNullOrEmpty(Request.QueryString["id"]) == false) {
                using (SqlConnection connection = new SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings["ConexaoSQLFotos"].ConnectionString)) {
                    using (SqlCommand command = new SqlCommand("SELECT * FROM Fotos WHERE id=@ImgId", connection)) {
                        command.CommandType = CommandType.Text;
                        // The id is bound as a parameter rather than concatenated into the SQL
                        // text.
                        command.Parameters.AddWithValue("@ImgId", Request.QueryString["id"]);
                        connection.Open();
                        SqlDataReader dr = command.ExecuteReader();
                        // Only the first matching row is used; when no row matches, no image bytes
                        // are written.
                        if (dr.Read()) {
                            byte[] bytes = (byte[])dr["imagem"];
                            Response.ContentType = TipoResposta(dr["tipo"].ToString());
                            // nosniff tells browsers not to guess a type other than the one set
                            // above.
                            Response.AddHeader("X-Content-Type-Options", "nosniff");
                            Response.OutputStream.Write(bytes, 0, bytes.Length);
                        }
                    }
                }
            }
        }
        
        private static string TipoResposta(string tipo) {
            // Example: image/png is returned unchanged, while image/svg+xml or text/plain falls
            // back to application/octet-stream.
            if (tipo.StartsWith("image/", StringComparison.OrdinalIgnoreCase)
                        && tipo.IndexOf("svg", StringComparison.OrdinalIgnoreCase) < 0) {
                return tipo;
            }
            return "application/octet-stream";
        }
    }
}
