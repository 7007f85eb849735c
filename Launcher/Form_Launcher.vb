''' <summary>
''' Builds the launcher window from the shared tag and program arrays. It shows one colored label
''' for each tag slot that has a title, and below them an icon-and-name row for each program of the
''' selected tag (TagsIndex). Clicking a tag stores its slot index in TagsIndex and rebuilds the
''' program panel. Clicking a program splits its id into a file name and arguments and starts it.
''' Closing the form hands over to EndSyori, which writes the arrays back to the settings file and
''' exits the application.
''' </summary>
Public Class Form_Launcher

    '----------------------------------------------------------------
    ' フォームのロード：タグを色付きで表示する
    '----------------------------------------------------------------
    Private Sub Form_Launcher_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' アイコン格納フォルダ
        Dim hIconDir As String = System.IO.Path.GetDirectoryName( _
            System.Reflection.Assembly.GetExecutingAssembly().Location) & "\Icon\"

        ' An empty title compares equal to Nothing here, so both empty and cleared slots are
        ' skipped and leave no gap in the panel.
        For hIx As Integer = 0 To 9
            If kousei_tag_title(hIx) <> Nothing Then
                Dim hTag As New Label
                hTag.Text = kousei_tag_title(hIx)
                ' Tag_Click reads the slot index back from Tag, so a label stays tied to its array
                ' slot even when earlier slots are skipped.
                hTag.Tag = hIx
                hTag.Size = New Size(100, 40)
                hTag.TextAlign = ContentAlignment.MiddleCenter
                ' タグの画像番号の色の画像
                hTag.BackgroundImage = GazouYomikomi(hIconDir & ImageFolderKensaku(kousei_tag_image(hIx)) & "\tag.png")
                hTag.BackgroundImageLayout = ImageLayout.Stretch
                AddHandler hTag.Click, AddressOf Tag_Click
                FlowLayoutPanel_Tag.Controls.Add(hTag)
            End If
        Next

        ' TagsIndex starts at 0 and is reset to 0 when a startup tag update removes a tag, so the
        ' first tag is shown on opening.
        ProgramHyouji()
    End Sub

    '----------------------------------------------------------------
    ' タグのクリック：そのタグのプログラムを表示する
    '----------------------------------------------------------------
    Private Sub Tag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Tag holds a boxed Integer, and it is converted implicitly on assignment.
        TagsIndex = DirectCast(sender, Control).Tag
        ProgramHyouji()
    End Sub

    '----------------------------------------------------------------
    ' 表示中のタグ（TagsIndex）のプログラムのアイコンと名称を表示する
    '----------------------------------------------------------------
    Private Sub ProgramHyouji()
        ' 表示中の画像を解放する
        For Each hControl As Control In FlowLayoutPanel_Program.Controls
            ' Only the PictureBoxes carry images, and removing the controls does not release them,
            ' so each bitmap is disposed before Clear.
            If TypeOf hControl Is PictureBox Then
                Clear_Image(hControl)
            End If
        Next
        FlowLayoutPanel_Program.Controls.Clear()

        ' Slots whose id is empty are skipped, matching hensu_to_doc, which writes only programs
        ' that have an id.
        For hJx As Integer = 0 To 9
            If kousei_tag_programid(TagsIndex, hJx) <> Nothing Then
                Dim hPict As New PictureBox
                hPict.Size = New Size(48, 48)
                hPict.SizeMode = PictureBoxSizeMode.Zoom
                ' Both the picture and the name label carry the slot index, so clicking either one
                ' launches the same program.
                hPict.Tag = hJx
                ' An iconpath of "0" uses the icon that IconImageSet extracted at startup. Any
                ' other value is read as an image file path. ToBitmap makes a new bitmap, so
                ' disposing it later leaves the cached Icon intact.
                If kousei_tag_programicon(TagsIndex, hJx) = "0" Then
                    ' プログラムのアイコン
                    If IconImage(TagsIndex, hJx) IsNot Nothing Then
                        hPict.Image = IconImage(TagsIndex, hJx).ToBitmap()
                    End If
                Else
                    hPict.Image = GazouYomikomi(kousei_tag_programicon(TagsIndex, hJx))
                End If

                Dim hName As New Label
                hName.Text = kousei_tag_programname(TagsIndex, hJx)
                hName.Tag = hJx
                hName.AutoSize = True

                AddHandler hPict.Click, AddressOf Program_Click
                AddHandler hName.Click, AddressOf Program_Click
                FlowLayoutPanel_Program.Controls.Add(hPict)
                FlowLayoutPanel_Program.Controls.Add(hName)
                ' The flow break after the name puts each icon-and-name pair on its own row.
                FlowLayoutPanel_Program.SetFlowBreak(hName, True)
            End If
        Next
    End Sub

    '----------------------------------------------------------------
    ' プログラムのクリック：引数付きで起動する
    '----------------------------------------------------------------
    Private Sub Program_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim hFilename As String = Nothing
        Dim hArguments() As String = {}

        ' ファイル名と引数に分割する
        GetArguments(kousei_tag_programid(TagsIndex, DirectCast(sender, Control).Tag), hFilename, hArguments)
        Try
            Process.Start(hFilename, String.Join(" ", hArguments))
        Catch ex As Exception
            ' A failed start only shows the file name and the exception message, and the launcher
            ' stays open.
            MsgBox(hFilename & vbCr & "を起動できませんでした。" & vbCr & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    '----------------------------------------------------------------
    ' フォームを閉じた：構成をファイルに書き込む
    '----------------------------------------------------------------
    Private Sub Form_Launcher_FormClosed(ByVal sender As System.Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        EndSyori(Me)
    End Sub

    ''' ******************************************************************
    ''' 画像ファイルを読み込む（読み込めない場合はNothing）
    ''' ******************************************************************
    Private Function GazouYomikomi(ByVal hFileName As String) As Image
        ' Any failure, including a Nothing path, a missing file or data that is not an image,
        ' returns Nothing instead of throwing.
        Try
            Using hStream As New System.IO.FileStream(hFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Using hImage As Image = Image.FromStream(hStream)
                    ' Copying into a new Bitmap lets both the stream and the decoded image be
                    ' disposed, so the image file is not left open.
                    Return New Bitmap(hImage)
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
