Imports System.Drawing.Imaging
Imports System.Reflection
Imports Album_Fotos
Imports Mono.Data.Sqlite

' The desktop album through Form2 on a copy of src/AlbumFotos.mdb, put where Form2 looks for it
' (beside the folder of the running program, less "bin"). Dialogs are answered by a timer.
Public Class Form2Tests
    Implements IDisposable

    ''' <summary>
    ''' Replace drops every "bin" in the startup path, not just the last folder, so the copy lands
    ''' wherever that leaves the path.
    ''' </summary>
    Private ReadOnly dados As String = Replace(Application.StartupPath, "bin", "") & "AlbumFotos.mdb"
    ' Mono's file dialog opens in the picture's folder and makes thumbnails of the images there on
    ' another thread; closing it meanwhile can hang. The picture's folder holds no file named as an image.
    Private ReadOnly figura As String = Path.Combine(Path.GetTempPath(), "album-teste", "figura")
    ''' <summary>
    ''' Texts of the message boxes, in the order the timer closed them. The tests compare the whole
    ''' list, so each test must raise exactly the boxes it expects.
    ''' </summary>
    Private ReadOnly mensagens As New List(Of String)
    Private respondedor As Timer
    ' The answer to a dialog that is not a message box (InputBox, OpenFileDialog).
    Private resposta As DialogResult = DialogResult.OK
    ''' <summary>
    ''' Stays Nothing until Abrir runs, which is why Dispose uses "?.".
    ''' </summary>
    Private form As Form2

    Public Sub New()
        ' Overwriting the database with a fresh copy before each test means no rows are left over
        ' from a previous test. The source file is found three folders above the test's base
        ' directory.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "src", "AlbumFotos.mdb"), dados, True)
        Directory.CreateDirectory(Path.GetDirectoryName(figura))
        ' The 7 by 5 size is how the tests recognise this picture after it is loaded or read back.
        Using imagem As New Bitmap(7, 5)
            imagem.Save(figura, ImageFormat.Bmp)
        End Using
    End Sub

    ''' <summary>
    ''' The timer is disposed first, so it no longer ticks while the form is torn down. Deleting the
    ''' copy leaves the next test to make its own.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        respondedor?.Dispose()
        form?.Dispose()
        File.Delete(dados)
    End Sub

    Private Sub Responder(sender As Object, e As EventArgs)
        ' The list is copied first because setting DialogResult closes a modal form, which changes
        ' OpenForms while it is being walked.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            ' Only visible modal forms are dialogs waiting for an answer. Form2 is shown modeless,
            ' so it is skipped.
            If Not f.Modal OrElse Not f.Visible Then Continue For
            ' Mono's MessageBoxForm keeps its text in this field.
            Dim texto = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' Finding the field marks the form as a message box. Its text is recorded and it is
            ' always answered OK.
            If texto IsNot Nothing Then
                mensagens.Add(CStr(texto.GetValue(f)))
                f.DialogResult = DialogResult.OK
            Else
                f.DialogResult = resposta
            End If
        Next
    End Sub

    ' The timer is made here, on the thread that runs the test and so the form.
    Private Sub Abrir()
        ' A WinForms timer ticks on this thread's message loop. A modal dialog runs its own loop
        ' there, so Responder still fires while PerformClick is blocked inside the dialog.
        respondedor = New Timer With {.Interval = 50}
        AddHandler respondedor.Tick, AddressOf Responder
        respondedor.Start()
        ' The timer is already running, so a dialog raised while Form2 is made or shown is
        ' answered too.
        form = New Form2()
        form.Show()
    End Sub

    ''' <summary>
    ''' Writes rows straight through SQLite, bypassing Form2, to give a test its starting data.
    ''' </summary>
    Private Sub Gravar(nome As String, foto As Byte())
        Using conexao As New SqliteConnection("Data Source=" & dados)
            conexao.Open()
            Using comando As New SqliteCommand("INSERT INTO Images (Filename, Photo) VALUES (@nome, @foto)", conexao)
                comando.Parameters.AddWithValue("@nome", nome)
                comando.Parameters.AddWithValue("@foto", foto)
                comando.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function Fotos() As List(Of Byte())
        Dim lista As New List(Of Byte())
        Using conexao As New SqliteConnection("Data Source=" & dados)
            conexao.Open()
            Dim leitor = New SqliteCommand("SELECT Photo FROM Images", conexao).ExecuteReader()
            While leitor.Read()
                lista.Add(CType(leitor(0), Byte()))
            End While
        End Using
        Return lista
    End Function

    Private Function Nomes() As String()
        ' Reads the first cell of each grid row, in display order.
        Return form.dgvImagens.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
    End Function

    Private Sub Procurar()
        ' Setting FileName makes the dialog open in the picture's folder. The timer then answers
        ' the dialog with resposta.
        form.OpenFileDialog1.FileName = figura
        form.btnProcurar.PerformClick()
    End Sub

    <Fact>
    Public Sub Lista_os_nomes_ao_iniciar()
        Gravar("praia", File.ReadAllBytes(figura))
        Gravar("serra", File.ReadAllBytes(figura))
        Abrir()
        Assert.Equal({"praia", "serra"}, Nomes())
        Assert.Equal("Nome do Arquivo de Imagem", form.dgvImagens.Columns(0).HeaderText)
        Assert.False(form.btnSalvar.Enabled)
    End Sub

    <Fact>
    Public Sub Procurar_mostra_a_imagem()
        Abrir()
        ' This text is set first to show that choosing a picture clears the name.
        form.txtNomeArquivo.Text = "antigo"
        Procurar()
        Assert.Equal(New Size(7, 5), form.picImagem.Image.Size)
        Assert.True(form.btnSalvar.Enabled)
        Assert.Equal("", form.txtNomeArquivo.Text)
    End Sub

    <Fact>
    Public Sub Salvar_guarda_a_imagem_com_o_nome()
        Abrir()
        Procurar()
        ' The first click has an empty name, the second saves, and the third differs only in case
        ' yet still gets the duplicate message.
        form.btnSalvar.PerformClick()
        form.txtNomeArquivo.Text = "praia"
        form.btnSalvar.PerformClick()
        form.txtNomeArquivo.Text = "PRAIA"
        form.btnSalvar.PerformClick()
        Assert.Equal({"Informe o nome da imagem", "Imagem Salva com sucesso !", "Ja existe uma imagem com esse nome no banco de dados !"}, mensagens)
        Assert.Equal({"praia"}, Nomes())
        Assert.Equal({File.ReadAllBytes(figura)}, Fotos())
        ' OnMouseDown is protected, so it is invoked through reflection.
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.txtNomeArquivo, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
        Assert.Equal("", form.txtNomeArquivo.Text)
    End Sub

    <Fact>
    Public Sub Clicar_num_nome_mostra_a_imagem()
        Gravar("praia", File.ReadAllBytes(figura))
        Abrir()
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.dgvImagens, {New DataGridViewCellEventArgs(0, 0)})
        Assert.Equal("praia", form.txtNomeArquivo.Text)
        Assert.Equal(New Size(7, 5), form.picImagem.Image.Size)
    End Sub

    <Fact>
    Public Sub Deletar_pelo_nome_do_InputBox()
        Gravar("praia", File.ReadAllBytes(figura))
        Gravar("serra", File.ReadAllBytes(figura))
        Abrir()
        form.txtNomeArquivo.Text = "praia"
        ' Cancel must leave both rows in place. The timer types nothing into the InputBox, so
        ' after OK the row deleted is "praia", the name in the text box.
        resposta = DialogResult.Cancel
        form.btnDeletar.PerformClick()
        Assert.Equal(2, Fotos().Count)
        resposta = DialogResult.OK
        form.btnDeletar.PerformClick()
        Assert.Equal({"Imagem deletada com sucesso !"}, mensagens)
        Assert.Equal({"serra"}, Nomes())
    End Sub

    <Fact>
    Public Sub Fechar_abre_o_Form3()
        Abrir()
        ' CurrentForm is not disposed by Dispose, so the test closes the Form3 itself.
        form.Close()
        Assert.False(form.Visible)
        Assert.IsType(Of Form3)(CurrentForm)
        Assert.True(CurrentForm.Visible)
        CurrentForm.Close()
    End Sub
End Class
