/*
 * Drives the running album site end to end over HTTP and checks the results both in the pages and
 * directly in the database that the site's Web.config names. Enviar walks the upload page as a
 * browser would: it gets the page, posts a calendar click to fill the date, then posts the form
 * with the file. Post re-sends the hidden fields the page carried, so each step needs the HTML
 * from the step before. Fotos reads back only the rows carrying this test's message, so tests can
 * share one database.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Web;
using System.Xml.Linq;
using Xunit;

// The web album through the started site: nginx on 127.0.0.1:8080, fastcgi-mono-server4, the pages
// and the SQL Server stand-in. Forms are posted back as a browser does, hidden fields included.
public class SiteTests
{
    /// <summary>
    /// Three folders up from the test binaries, then web: Web.config and Global.asax are read from
    /// there.
    /// </summary>
    static readonly string Web = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "web");
    /// <summary>
    /// Redirects are not followed, so AssertRetornar can see the 302 and its Location header.
    /// </summary>
    static readonly HttpClient Http = new HttpClient(new HttpClientHandler { AllowAutoRedirect = false }) { BaseAddress = new Uri("http://127.0.0.1:8080/") };
    /// <summary>
    /// Fixed file content that is uploaded and inserted, then compared byte for byte with what the
    /// database and Imagem.aspx give back.
    /// </summary>
    static readonly byte[] Png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==");
    /// <summary>
    /// xUnit builds a new instance for each test, so each test gets its own message and Fotos sees
    /// only that test's rows.
    /// </summary>
    readonly string mensagem = "Foto " + Guid.NewGuid();

    static string Get(string page)
    {
        return Http.GetStringAsync(page).Result;
    }

    // Posts the page's form: its hidden fields, the given fields and a file part for fupFoto.
    static HttpResponseMessage Post(string page, string html, Dictionary<string, string> campos, string arquivo = "", byte[] bytes = null)
    {
        var form = new MultipartFormDataContent();
        // Hidden fields are sent back HTML-decoded unless the caller supplies the same name. The
        // pattern only finds inputs whose type comes before name and whose value follows.
        foreach (Match m in Regex.Matches(html, "<input type=\"hidden\" name=\"([^\"]+)\"[^>]*value=\"([^\"]*)\""))
            if (!campos.ContainsKey(m.Groups[1].Value)) form.Add(new StringContent(WebUtility.HtmlDecode(m.Groups[2].Value)), Quoted(m.Groups[1].Value));
        foreach (var campo in campos) form.Add(new StringContent(campo.Value), Quoted(campo.Key));
        // With no file given, an empty part is still sent under the given name; Enviar("", null)
        // sends one with no file name.
        if (page == "Incluir.aspx") form.Add(new ByteArrayContent(bytes ?? new byte[0]), Quoted("fupFoto"), Quoted(arquivo));
        return Http.PostAsync(page, form).Result;
    }

    // As browsers send them: ASP.NET under Mono reads only quoted names.
    static string Quoted(string name)
    {
        return "\"" + name + "\"";
    }

    // Picks the first day on calFoto, then posts the form with the file and that date, or the given
    // one; gives the answer and the picked date.
    Tuple<string, DateTime> Enviar(string arquivo, byte[] bytes, string data = null)
    {
        string pagina = Get("Incluir.aspx");
        string dia = Regex.Match(pagina, "__doPostBack\\('calFoto','(\\d+)'\\)").Groups[1].Value;
        pagina = Post("Incluir.aspx", pagina, new Dictionary<string, string> { { "__EVENTTARGET", "calFoto" }, { "__EVENTARGUMENT", dia } }).Content.ReadAsStringAsync().Result;
        // The date defaults to what the calendar postback wrote into txtData; passing "" tests a
        // missing date.
        data = data ?? Regex.Match(pagina, "value=\"([^\"]*)\" name=\"txtData\"").Groups[1].Value;
        var campos = new Dictionary<string, string> { { "txtMensagem", mensagem }, { "txtData", data }, { "btnEnviar", "Enviar" } };
        string resposta = Post("Incluir.aspx", pagina, campos, arquivo, bytes).Content.ReadAsStringAsync().Result;
        return Tuple.Create(resposta, new DateTime(2000, 1, 1).AddDays(int.Parse(dia)));
    }

    static SqlConnection Conectar()
    {
        // Same connection string as the pages use, so the test reads and writes the site's own
        // database.
        var conexao = XDocument.Load(Path.Combine(Web, "Web.config")).Descendants("add").First(e => (string)e.Attribute("name") == "ConexaoSQLFotos");
        var sql = new SqlConnection((string)conexao.Attribute("connectionString"));
        sql.Open();
        return sql;
    }

    // The rows stored with this test's message: id, imagem, tamanho, tipo, data.
    List<object[]> Fotos()
    {
        using (var sql = Conectar())
        {
            var comando = new SqlCommand("SELECT id, imagem, tamanho, tipo, data FROM Fotos WHERE mensagem=@mensagem", sql);
            comando.Parameters.AddWithValue("@mensagem", mensagem);
            var linhas = new List<object[]>();
            using (var leitor = comando.ExecuteReader())
                while (leitor.Read())
                {
                    var linha = new object[5];
                    leitor.GetValues(linha);
                    linhas.Add(linha);
                }
            return linhas;
        }
    }

    /// <summary>
    /// Posting btnRetornar must answer 302 Found with a Location ending in /Default.aspx.
    /// </summary>
    static void AssertRetornar(string page)
    {
        var resposta = Post(page, Get(page), new Dictionary<string, string> { { "btnRetornar", "Retornar" } });
        Assert.Equal(HttpStatusCode.Found, resposta.StatusCode);
        Assert.EndsWith("/Default.aspx", resposta.Headers.Location.OriginalString);
    }

    [Fact]
    public void Home_and_about_pages_with_the_menu()
    {
        foreach (var page in new[] { "Default.aspx", "About.aspx" })
        {
            string html = Get(page);
            foreach (var destino in new[] { "Default.aspx", "Incluir.aspx", "Exibir.aspx", "About.aspx" })
                Assert.Matches("<a[^>]+href=\"[^\"]*" + destino + "\"", html);
        }
        Assert.Contains("Sobre", Get("About.aspx"));
    }

    [Fact]
    public void Upload_stores_the_photo_with_its_message_and_date()
    {
        var enviado = Enviar("praia.png", Png);
        Assert.Contains("Imagem enviado com sucesso...", enviado.Item1);
        Enviar("FOTO.JPG", Png);
        var fotos = Fotos();
        // The ".png" upload must store image/png and "FOTO.JPG" image/jpeg, in the order the rows
        // come back.
        Assert.Equal(new[] { "image/png", "image/jpeg" }, fotos.Select(f => (string)f[3]));
        Assert.Equal(Png, (byte[])fotos[0][1]);
        Assert.Equal(Png.Length, Convert.ToInt32(fotos[0][2]));
        // The stored date must equal the calendar day picked, with no time part.
        Assert.Equal(enviado.Item2, fotos[0][4]);
        AssertRetornar("Incluir.aspx");
    }

    [Fact]
    public void Upload_refuses_another_extension_no_file_or_no_date()
    {
        // Refused in turn: a .txt name, an empty file part, and an empty date. None may leave a
        // row.
        Assert.Contains("Informações inválidas...", Enviar("nota.txt", Png).Item1);
        Assert.Contains("Informações inválidas...", Enviar("", null).Item1);
        Assert.Contains("Informações inválidas...", Enviar("praia.png", Png, "").Item1);
        Assert.Empty(Fotos());
    }

    [Fact]
    public void Gallery_lists_every_photo()
    {
        Enviar("praia.gif", Png);
        // Single also checks that exactly one row was stored.
        var id = Fotos().Single()[0];
        string html = Get("Exibir.aspx");
        Assert.Contains(mensagem, html);
        Assert.Contains("src=\"Imagem.aspx?id=" + id + "\"", html);
        AssertRetornar("Exibir.aspx");
    }

    [Fact]
    public void Picture_gives_the_stored_bytes_with_a_safe_type()
    {
        using (var sql = Conectar())
            foreach (var tipo in new[] { "image/png", "image/svg+xml" })
            {
                // Rows are inserted directly, so a type the upload page would never store,
                // image/svg+xml, can be served.
                var comando = new SqlCommand("INSERT INTO Fotos(imagem, tamanho, tipo, data, mensagem) VALUES (@imagem, 1, @tipo, @data, @mensagem)", sql);
                comando.Parameters.AddWithValue("@imagem", Png);
                comando.Parameters.AddWithValue("@tipo", tipo);
                comando.Parameters.AddWithValue("@data", DateTime.Today);
                comando.Parameters.AddWithValue("@mensagem", mensagem);
                comando.ExecuteNonQuery();
            }
        // ids[0] is taken as the png row and ids[1] as the svg row, in the order the rows come
        // back.
        var ids = Fotos().Select(f => f[0]).ToList();
        var png = Http.GetAsync("Imagem.aspx?id=" + ids[0]).Result;
        Assert.Equal(Png, png.Content.ReadAsByteArrayAsync().Result);
        Assert.Equal("image/png", png.Content.Headers.ContentType.MediaType);
        Assert.Equal("nosniff", png.Headers.GetValues("X-Content-Type-Options").Single());
        var svg = Http.GetAsync("Imagem.aspx?id=" + ids[1]).Result;
        Assert.Equal("application/octet-stream", svg.Content.Headers.ContentType.MediaType);
        // An id matching no row and a missing id must both give an empty body.
        Assert.Empty(Http.GetByteArrayAsync("Imagem.aspx?id=0").Result);
        Assert.Empty(Http.GetByteArrayAsync("Imagem.aspx").Result);
    }

    [Fact]
    public void Global_asax_registers_Album_Fotos_Global()
    {
        string asax = File.ReadAllText(Path.Combine(Web, "Global.asax"));
        // Resolves the Inherits name inside the assembly that holds Album_Fotos.Global. An unknown
        // name gives null, which IsAssignableFrom rejects.
        var tipo = typeof(Album_Fotos.Global).Assembly.GetType(Regex.Match(asax, "Inherits=\"([^\"]+)\"").Groups[1].Value);
        Assert.True(typeof(HttpApplication).IsAssignableFrom(tipo));
        Assert.Equal(HttpStatusCode.OK, Http.GetAsync("Default.aspx").Result.StatusCode);
    }
}
