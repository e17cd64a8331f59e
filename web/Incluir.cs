/*
 * Stores an uploaded photo with a date and a message in the Fotos table. The calendar fills the
 * date box, and the custom validator accepts only a short list of file extensions. The send button
 * checks the file, the validator result and the date again. It then reads the upload into memory
 * and inserts it with parameterized SQL. TipoImagem derives the stored type from the file name,
 * and Imagem filters that type again when it serves the photo.
 */
namespace Album_Fotos {
    using System;
    using System.Configuration;
    using System.Data.SqlClient;
    using System.Data;
    
    
    public class Incluir : System.Web.UI.Page {
        
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        
        protected System.Web.UI.WebControls.FileUpload fupFoto;
        
        protected System.Web.UI.WebControls.CustomValidator cusVal;
        
        protected System.Web.UI.WebControls.TextBox txtMensagem;
        
        protected System.Web.UI.WebControls.TextBox txtData;
        
        protected System.Web.UI.WebControls.Calendar calFoto;
        
        protected System.Web.UI.WebControls.Label lblmsg;
        
        protected System.Web.UI.WebControls.Button btnEnviar;
        
        protected System.Web.UI.WebControls.Button btnRetornar;
        
        protected void Page_Load(object sender, EventArgs e) {
        }
        
        protected void calFoto_SelectionChanged(object sender, EventArgs e) {
            // Uses the current culture's short format, so btnEnviar_Click can parse the text back
            // with the same culture.
            txtData.Text = calFoto.SelectedDate.ToShortDateString();
        }
        
        protected void cusVal_ServerValidate(object source, System.Web.UI.WebControls.ServerValidateEventArgs args) {
            string[] extensoes = new string[] {
                    "jpg",
                    "jpeg",
                    "png",
                    "gif",
                    "bmp"};
            // Starts invalid, so an empty file name or an unlisted extension fails validation.
            args.IsValid = false;
            string name = fupFoto.PostedFile.FileName;
            if (string.IsNullOrEmpty(name) == false) {
                // Takes the text after the last dot and lowercases it, so foto.JPG gives jpg. A
                // name with no dot gives LastIndexOf -1, which makes the whole name the candidate.
                string extensao = name.Substring(name.LastIndexOf('.') + 1).ToLower();
                // The loop does not stop at a match, and no later entry resets IsValid to false,
                // so any single match is enough.
                for (int i = 0; i < extensoes.Length; i++) {
                    if (extensao == extensoes[i]) {
                        args.IsValid = true;
                    }
                }
            }
        }
        
        protected void btnEnviar_Click(object sender, EventArgs e) {
            // PostedFile is null-checked before FileName is read, and cusVal.IsValid is read only
            // after that check passes. DateTime.TryParse uses the current culture, matching
            // ToShortDateString in calFoto_SelectionChanged; an empty or malformed date is refused.
            if (fupFoto.PostedFile != null
                        && string.IsNullOrEmpty(fupFoto.PostedFile.FileName) == false
                        && cusVal.IsValid == true
                        && DateTime.TryParse(txtData.Text, out DateTime data)) {
                // The buffer is sized from the declared upload length, which is also stored as
                // tamanho.
                byte[] img = new Byte[fupFoto.PostedFile.ContentLength];
                fupFoto.PostedFile.InputStream.Read(img, 0, fupFoto.PostedFile.ContentLength);
                String cs = System.Configuration.ConfigurationManager.ConnectionStrings["ConexaoSQLFotos"].ConnectionString;
                // The connection is created here but opened only inside the using block below,
                // which disposes it once the insert finishes.
                SqlConnection cn = new SqlConnection(cs);
                String cmdstr = "INSERT INTO Fotos(imagem, tamanho, tipo, data, mensagem) VALUES" +
                    " (@imagem, @tamanho, @tipo, @data, @mensagem)";
                SqlCommand myCommand = new SqlCommand(cmdstr, cn);
                myCommand.CommandType = System.Data.CommandType.Text;
                // The image is bound explicitly as SqlDbType.Image sized to the byte count. The
                // other parameters use AddWithValue, which infers the SQL type from each value.
                myCommand.Parameters.Add("@imagem", System.Data.SqlDbType.Image, img.Length).Value = img;
                myCommand.Parameters.AddWithValue("@tamanho", img.Length);
                // The stored type comes from the file name, not from the uploaded bytes.
                myCommand.Parameters.AddWithValue("@tipo", TipoImagem(fupFoto.PostedFile.FileName));
                myCommand.Parameters.AddWithValue("@data", data);
                myCommand.Parameters.AddWithValue("@mensagem", txtMensagem.Text);
                using (cn) {
                    cn.Open();
                    myCommand.ExecuteNonQuery();
                }
                // Reached only if ExecuteNonQuery returns without throwing.
                lblmsg.Text = " Imagem enviado com sucesso...";
            }
            else {
                // Any failed check in the condition, including an unparsable date, ends here with
                // this one message.
                lblmsg.Text = "Informações inválidas...";
            }
        }
        
        protected void btnRetornar_Click(object sender, EventArgs e) {
            Response.Redirect("Default.aspx");
        }
        
        private static string TipoImagem(string name) {
            // Examples: foto.jpeg gives image/jpeg, icone.PNG gives image/png and capa.bmp gives
            // image/bmp.
            string extensao = name.Substring(name.LastIndexOf('.') + 1).ToLower();
            if (extensao == "jpg" || extensao == "jpeg") {
                return "image/jpeg";
            }
            return "image/" + extensao;
        }
    }
}
