' A Windows Forms screen that stores picture files as binary rows in the Images table of an Access
' (Jet) database and displays them again. Every database method shares the single conn field: it
' opens the connection, runs one command and closes it again, so one method must close the
' connection before calling another. Browsing loads a file into the picture box and enables
' saving. Saving rejects a duplicate name, inserts the bytes and reloads the grid. Clicking a grid
' cell fetches the bytes by name and shows them. Closing the form hides it and opens Form3.
Imports System.IO
Imports System.Data.OleDb

Namespace Album_Fotos
Public Class Form2
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Replace removes every "bin" in the startup path. A path of C:\App\bin becomes C:\App\ and
    ''' then C:\App\AlbumFotos.mdb, which is the project folder above bin. Every other occurrence of
    ''' "bin" in the path is removed as well.
    ''' </summary>
    Dim conn As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + Replace(Application.StartupPath, "bin", "") + "AlbumFotos.mdb;Mode=ReadWrite;Persist Security Info=False")
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '-----Inicializações

        Me.btnSalvar.Enabled = False
        carregaImagens()

    End Sub


#Region "Carrega Imagens"


    ''' <summary>
    ''' Only the FileName column is fetched and bound as table 0, so the grid holds names and no
    ''' image bytes. formataGrid depends on column 0 being that name.
    ''' </summary>
    Private Sub carregaImagens()
        Try

            'Carrega NomeArquivo no DataGrid

            Dim strSQL As String = "SELECT FileName FROM Images"
            Dim adaptadorCarrega As OleDbDataAdapter
            Dim dataSet As DataSet

            conn.Open()
            adaptadorCarrega = New OleDbDataAdapter(strSQL, conn)
            dataSet = New DataSet
            adaptadorCarrega.Fill(dataSet)
            Me.dgvImagens.DataSource = dataSet.Tables(0)
            formataGrid()

        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        Finally
            conn.Close()
        End Try

    End Sub


#End Region

    Private Sub btnSalvar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalvar.Click

        '-----Salva as imagens no Banco de Dados
        If txtNomeArquivo.Text = "" Then
            MsgBox("Informe o nome da imagem")
            txtNomeArquivo.Focus()
        Else
            Try
                ' VerificarSeImagemExiste opens and closes conn itself, so it has to finish before
                ' conn.Open below.
                If Not VerificarSeImagemExiste(Me.txtNomeArquivo.Text) Then

                    Dim fs As New FileStream(OpenFileDialog1.FileName, FileMode.Open, FileAccess.Read)
                    Dim br As New BinaryReader(fs)
                    ' The upper bound is Length - 1, so the array holds exactly Length bytes. A
                    ' 1000-byte file gives indices 0 to 999.
                    Dim imagem(CInt(fs.Length - 1)) As Byte
                    br.Read(imagem, 0, CInt(fs.Length))
                    br.Close()
                    Dim strSQL As String = "INSERT INTO Images (Filename,Photo) VALUES (?,?)"
                    Dim comando As OleDbCommand = New OleDbCommand(strSQL, conn)
                    ' OleDb binds the ? placeholders by position, not by name, so parameters must
                    ' be added in column order: Filename first, then Photo.
                    comando.Parameters.Add("@Filename", OleDbType.VarChar).Value = Me.txtNomeArquivo.Text
                    comando.Parameters.Add("@Photo", OleDbType.Binary).Value = imagem

                    conn.Open()
                    comando.ExecuteNonQuery()
                    MessageBox.Show("Imagem Salva com sucesso !", "Álbum de Fotos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' The connection is closed before carregaImagens runs, because that method
                    ' opens conn again and opening a connection that is already open throws.
                    conn.Close()

                    carregaImagens()
                Else
                    MessageBox.Show("Ja existe uma imagem com esse nome no banco de dados !", "Álbum de Fotos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As System.Exception
                MessageBox.Show(ex.Message)
            Finally
                If conn.State = ConnectionState.Open Then
                    conn.Close()
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns True when any row has this name. The Finally block still runs after Return, which
    ''' closes conn. When an exception is raised, the message is shown and the name is treated as
    ''' not existing.
    ''' </summary>
    Private Function VerificarSeImagemExiste(ByVal nomeImagem As String) As Boolean
        Try
            Dim strSQL As String = "SELECT Photo FROM Images WHERE FileName=?"
            Dim cmd As OleDbCommand
            Dim dr As OleDbDataReader
            conn.Open()
            dr = Nothing
            cmd = New OleDbCommand(strSQL, conn)
            cmd.Parameters.Add("@FileName", OleDbType.VarChar).Value = nomeImagem
            dr = cmd.ExecuteReader()
            If (dr.HasRows = True) Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        Finally

            conn.Close()
        End Try
        Return False
    End Function

    Private Sub btnProcurar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcurar.Click

        '-----Busca o Arquivo de imagem

        Try
            ' The result of the dialog is not checked. Image.FromFile loads whatever FileName
            ' holds, and a failure goes to the message box before Save is enabled.
            OpenFileDialog1.ShowDialog()
            Me.picImagem.Image = Image.FromFile(OpenFileDialog1.FileName)
            Me.btnSalvar.Enabled = True
            ' The name is cleared, so the user must type a name before saving.
            Me.txtNomeArquivo.Text = ""

        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub btnDeletar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeletar.Click
        '------Deleta Imagem
        Try
            Dim nomeImagem As String
            ' InputBox offers the current name as the default and returns an empty string on
            ' Cancel, which skips the delete.
            nomeImagem = InputBox("Informe o nome para deletar", "Nome da Imagem a ser Deletada", txtNomeArquivo.Text)
            If Not String.IsNullOrEmpty(nomeImagem) Then
                Dim strSQL As String = "DELETE FROM Images WHERE FileName=?"
                Dim comando As OleDbCommand
                conn.Open()
                comando = New OleDbCommand(strSQL, conn)
                comando.Parameters.Add("@FileName", OleDbType.VarChar).Value = nomeImagem
                ' The count of affected rows is not examined, so the success message appears even
                ' when no row matched the name.
                comando.ExecuteNonQuery()
                MessageBox.Show("Imagem deletada com sucesso !", "Álbum de Fotos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                conn.Close()

                carregaImagens()
            End If
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        Finally
            conn.Close()
        End Try
    End Sub

    Private Sub Form2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing


        ' The close is not cancelled. This form is hidden and a new Form3 is stored in CurrentForm
        ' and shown.
        Me.Hide()

        CurrentForm = New Form3()
        CurrentForm.Show()

    End Sub

    Private Sub dgvImagens_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvImagens.CellClick

        ' A click on a header gives an index of -1, and indexing Rows with it would throw.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then
            Exit Sub
        End If

        Dim valor As Object
        valor = dgvImagens.Rows(e.RowIndex).Cells(e.ColumnIndex).Value

        ' A null FileName cell clears the name and loads no image.
        If IsDBNull(valor) Then
            Me.txtNomeArquivo.Text = ""
        Else
            Me.txtNomeArquivo.Text = CStr(valor)

            Processar(Me.txtNomeArquivo.Text)
        End If

    End Sub

    Private Sub Processar(ByVal nomeImagem As String)

        '-----Pega a imagem no Banco de dados e carrega no Picturebox

        Try


            Dim strSQL As String = "SELECT Photo FROM Images WHERE FileName=?"
            Dim comando As OleDbCommand
            conn.Open()
            comando = New OleDbCommand(strSQL, conn)
            comando.Parameters.Add("@FileName", OleDbType.VarChar).Value = nomeImagem
            Dim fullfotoData() As Byte
            ' ExecuteScalar returns Photo from the first matching row. If no row matches, the
            ' result is Nothing and reading .Length throws, so the message box shows the error.
            fullfotoData = CType(comando.ExecuteScalar(), Byte())

            If (fullfotoData.Length > 0) Then
                Dim stream As New MemoryStream(fullfotoData, True)
                ' Write copies the array onto its own buffer starting at 0 and leaves the stream
                ' position at the end.
                stream.Write(fullfotoData, 0, fullfotoData.Length)
                ' Using disposes the decoded bitmap. This works only because AjustarEscala stores
                ' a separate copy of it.
                Using imagem As New Bitmap(stream)
                    AjustarEscala(imagem)
                End Using
                stream.Close()
            End If
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        Finally
            conn.Close()
        End Try
    End Sub

    Private Sub AjustarEscala(ByVal img As System.Drawing.Image)
        Try
            ' A new Bitmap copies the pixels, so the picture box no longer depends on the image
            ' the caller disposes.
            Me.picImagem.Image = New System.Drawing.Bitmap(img)
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub txtNomeArquivo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtNomeArquivo.MouseDown

        ' Any click in the box clears it, including a name just filled in from the grid.
        Me.txtNomeArquivo.Text = ""
    End Sub

    Private Sub formataGrid()

        '-----Formata a Grid de Imagens
        Dim objGrid As DataGridView = dgvImagens

        ' Rows size to fit their displayed cells, so wrapped long names (see WrapMode) make rows
        ' taller.
        objGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
        objGrid.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        objGrid.RowsDefaultCellStyle.BackColor = Color.White
        objGrid.AlternatingRowsDefaultCellStyle.BackColor = Color.Aquamarine
        objGrid.Columns.Item(0).HeaderText = "Nome do Arquivo de Imagem"
        objGrid.Columns.Item(0).Width = 200
        objGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        objGrid.DefaultCellStyle.NullValue = " - "
        objGrid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        ' This only drops the local reference; dgvImagens keeps the settings.
        objGrid = Nothing
    End Sub


End Class
End Namespace
