Imports System.IO
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace Controls
''' <summary>
''' Renders an upload box in a one-cell table. On a postback click it validates the posted file,
''' saves it under a year-month folder, records it through ValviNixSaveUpLoad, and writes script
''' that drops a tag for it into the parent page's editor. The host must set ForumConfig before the
''' children are built, because CreateChildControls reads the user's group settings from it. It then
''' shows either an error text or the file input, button and result literal. Per-user daily and
''' per-visit counts are loaded before building and written back after each successful save, and
''' they cap further uploads.
''' </summary>
Public Class ElsaFen
    Inherits Control
    Implements INamingContainer

    Dim _ForumConfig As ForumConfig
    Dim _ControlType As Byte
    Dim UpLoadFile As HtmlInputFile
    Dim Submit As Button
    Dim LitAction As Literal
    Dim DateUpNum As Integer    '今天已上传文件数
    Dim OneUpNum As Integer     '本次已上传文件数
    ''' <summary>
    ''' Comma-split group settings. The positions used are 9 for upload permission ("0" denies), 10
    ''' for the per-visit limit, 11 for the daily limit and 12 for the size limit in KB.
    ''' </summary>
    Dim UserGroupSetting() As String
    ''' <summary>
    ''' Reset at the start of Submit_Click, so errors found while building the children do not carry
    ''' into a click.
    ''' </summary>
    Dim FoundErr As Boolean = False
    Dim ErrMsg As String
    ''' <summary>
    ''' Resolved through Server.MapPath. It always ends with "/" so GetDirectory can append the
    ''' month folder.
    ''' </summary>
    Dim _FilePath As String = "UpLoadFile/"

    Public WriteOnly Property ForumConfig() As ForumConfig
        Set(ByVal Value As ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    Public WriteOnly Property ControlType() As Byte
        Set(ByVal Value As Byte)
            _ControlType = Value
        End Set
    End Property

    Public WriteOnly Property FilePath() As String
        Set(ByVal Value As String)
            _FilePath = Value
            ' Example: "Files" becomes "Files/", while "Files/" is left unchanged.
            If Right(_FilePath, 1) <> "/" Then _FilePath += "/"
        End Set
    End Property

    ''' <summary>
    ''' A postback looks up posted fields before the page's Load hands on the config; the
    ''' children wait for it, and the page reads their fields after Load.
    ''' </summary>
    Protected Overrides Sub EnsureChildControls()
        If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
    End Sub

    Protected Overrides Sub CreateChildControls()
        '取权限
        UserGroupSetting = Split(_ForumConfig.ValviNixUser.UserGroupSetting, ",")
        Dim Request As HttpRequest = HttpContext.Current.Request
        ' The checks run in order: forum, then permission. Only after both pass are the counts
        ' loaded and compared, daily before per-visit.
        If _ForumConfig.ForumID = 0 Then
            FoundErr = True
            ErrMsg = "错误的版面参数！请确认您是从有效的连接进入。"
        ElseIf UserGroupSetting(9) = "0" Then
            FoundErr = True
            ErrMsg = "你没有上传文件的权限！"
        Else

            Call GetCookies()
            '判断权限
            If DateUpNum >= CInt(UserGroupSetting(11)) Then
                FoundErr = True
                ErrMsg = "今日已经达到最大上传数！"

            ElseIf OneUpNum >= CInt(UserGroupSetting(10)) Then
                FoundErr = True
                ErrMsg = "本次已经达到最大上传数！"
            End If
        End If

        '建立控件
        Dim ControlTable As New Table
        Dim CurrentRow As TableRow
        Dim CurrentCell As TableCell

        CurrentRow = New TableRow
        CurrentCell = New TableCell
        ' On error the cell holds only text, so UpLoadFile, Submit and LitAction stay Nothing and
        ' no click handler is wired.
        If FoundErr Then
            '显示列表错误
            CurrentCell.Text = ErrMsg
        Else

            UpLoadFile = New HtmlInputFile
            Submit = New Button
            Submit.Text = "上 传"
            LitAction = New Literal

            CurrentCell.Controls.Add(UpLoadFile)
            CurrentCell.Controls.Add(Submit)
            CurrentCell.Controls.Add(LitAction)

            ' The handler is attached only on postback, which is the only time a click can be
            ' raised.
            If Page.IsPostBack Then
                AddHandler Submit.Click, AddressOf Submit_Click
            End If
        End If

        CurrentRow.Cells.Add(CurrentCell)

        ControlTable.Rows.Add(CurrentRow)

        Controls.Add(ControlTable)
    End Sub

    ' The counts stay on the server, out of the browser's reach: today's under the member's name
    ' for a day from the last upload, this visit's in the session. A missing one reads as 0.
    Private Sub GetCookies()
        ' CInt of a missing entry gives 0, so a first upload starts both counts from zero.
        DateUpNum = CInt(HttpContext.Current.Cache("DateUpNum|" & _ForumConfig.ValviNixUser.UserName))
        OneUpNum = CInt(HttpContext.Current.Session("OneUpNum"))
    End Sub

    Private Sub WriteCookies()
        ' Keying by user name gives each member one daily count shared across all their sessions.
        HttpContext.Current.Cache.Insert("DateUpNum|" & _ForumConfig.ValviNixUser.UserName, DateUpNum, Nothing, Now().AddDays(1), Caching.Cache.NoSlidingExpiration)
        HttpContext.Current.Session("OneUpNum") = OneUpNum
    End Sub
    '保存上传文件过程
    Public Sub Submit_Click(ByVal Sender As Object, ByVal e As EventArgs)
        '文件相关变量
        Dim FileName, FileEXT As String
        FoundErr = False
        ' The checks stop at the first failure, and the extension is examined only if name, length
        ' and size all pass.
        If UpLoadFile.PostedFile.FileName = "" Then
            FoundErr = True
            ErrMsg = "上传的文件名不能为空，[<a href=# onclick=history.go(-1)>重新上传</a>]"

        ElseIf UpLoadFile.PostedFile.ContentLength <= 0 Then
            FoundErr = True
            ErrMsg = "上传的文件格式不正确，[<a href=# onclick=history.go(-1)>重新上传</a>]"

        ElseIf UpLoadFile.PostedFile.ContentLength > (CInt(UserGroupSetting(12)) * 1024) Then
            FoundErr = True
            ErrMsg = "上传的文件大小超过了限制，[<a href=# onclick=history.go(-1)>重新上传</a>]"
        Else

            FileName = UpLoadFile.PostedFile.FileName
            ' Example: for "C:\a\b.jpg", LastIndexOf gives 4 and Mid from position 6 yields
            ' "b.jpg". With no backslash, LastIndexOf is -1, so Mid starts at 1 and keeps the
            ' whole name.
            FileName = Replace(Mid(FileName, (FileName.LastIndexOf("\") + 2)), "\", "")
            Dim TemStrArr() As String = Split(FileName, ".")
            ' Takes the piece after the last dot: "a.tar.gz" gives "gz". A name without a dot
            ' yields the whole name, which must then match the allowed list itself.
            FileEXT = TemStrArr(TemStrArr.Length - 1)
            If Not (CheckFileExt(FileEXT)) Then
                FoundErr = True
                ErrMsg = "上传的文件格式不正确，[<a href=# onclick=history.go(-1)>重新上传</a>]"

            End If

        End If

        If FoundErr = True Then
            LitAction.Text = ErrMsg
        Else

            Dim UpFile As New ValviNixUpFile

            UpFile.ForumID = _ForumConfig.ValviNixForum.ForumID
            UpFile.UserName = _ForumConfig.ValviNixUser.UserName
            ' The stored name is built fresh from the folder and timestamp digits, so the client's
            ' original name is not kept.
            UpFile.FileName = GetDirectory() & GetFileName() & "." & FileEXT
            UpFile.FileType = CheckFileType(FileEXT)
            UpFile.FileSize = UpLoadFile.PostedFile.ContentLength
            UpFile.FileFlag = 4
            UpFile.ViewName = UpFile.UserName
            UpFile.FileExt = FileEXT

            ' The database record is written only after SaveAs returns.
            If SaveFile(UpFile.FileName) Then
                UpFile.FileID = _ForumConfig.IIxneTroData.ValviNixSaveUpLoad(UpFile)

                ' Images and Flash are inserted by path for direct display. Other types get a link
                ' to ValviNixViewFile.aspx carrying the new FileID.
                If UpFile.FileType = 1 Or UpFile.FileType = 2 Then
                    ' Forum setting 17 equal to "1" appends to the rich editor's body HTML.
                    ' Otherwise the text goes into the Form1 textarea.
                    If _ForumConfig.ValviNixForum(17) = "1" Then
                        HttpContext.Current.Response.Write("<script>parent.MyValviNixEditor_Editor.document.body.innerHTML+='[upload=" & UpFile.FileExt & "]" & UpFile.FileName & "[/upload]<br>'</script>")
                    Else
                        HttpContext.Current.Response.Write("<script>parent.Form1.MyValviNixEditor.value+='[upload=" & UpFile.FileExt & "]" & UpFile.FileName & "[/upload]'</script>")
                    End If
                Else
                    If _ForumConfig.ValviNixForum(17) = "1" Then
                        HttpContext.Current.Response.Write("<script>parent.MyValviNixEditor_Editor.document.body.innerHTML+='[upload=" & UpFile.FileExt & "]ValviNixViewFile.aspx?FileID=" & UpFile.FileID & "[/upload]<br>'</script>")
                    Else
                        HttpContext.Current.Response.Write("<script>parent.Form1.MyValviNixEditor.value+='[upload=" & UpFile.FileExt & "]ValviNixViewFile.aspx?FileID=" & UpFile.FileID & "[/upload]'</script>")
                    End If
                End If

                ' Appends the ID with a trailing comma, so the parent field accumulates a
                ' comma-separated list of IDs across uploads.
                HttpContext.Current.Response.Write("<script>parent.Form1.UpFileRename.value+='" & UpFile.FileID & ",'</script>")

                ' The counts rise only after a successful save and record. They are stored before
                ' SucMsg reads them.
                DateUpNum += 1
                OneUpNum += 1
                Call WriteCookies()
                LitAction.Text = SucMsg()
            End If
        End If
        ' Hidden after every click, whether it succeeded or failed. Error messages offer a
        ' history-back link to try again.
        UpLoadFile.Visible = False
        Submit.Visible = False
    End Sub

    Private Function CheckFileExt(ByVal FileEXT As String) As Boolean


        ' These extensions are rejected before the forum's list is consulted, so listing them
        ' there has no effect.
        If LCase(FileEXT) = "asp" Or LCase(FileEXT) = "asa" Or LCase(FileEXT) = "aspx" Then
            Return False
        End If

        Dim ExtArray() As String
        Dim UpFiles As String = _ForumConfig.ValviNixForum(25)
        ExtArray = Split(UpFiles, ",")
        Dim i As Integer
        For i = 0 To ExtArray.Length - 1
            ' The comparison is case-insensitive and the list entries are trimmed: "JPG" matches "
            ' jpg".
            If FileEXT.ToLower = ExtArray(i).Trim.ToLower Then
                Return True
            End If
        Next
        Return False


    End Function

    '检查上传文件的类型
    Private Function CheckFileType(ByVal FileEXT As String) As Byte
        ' Example: "JPG" becomes "jpg" and returns 1, while "doc" falls through to 5.
        FileEXT = FileEXT.Replace(".", "").ToLower
        Select Case LCase(FileEXT)
            Case "gif", "jpg", "jpeg", "png", "bmp", "tif", "iff"    '图像类型文件
                Return 1
            Case "swf", "swi"       'Flash格式文件
                Return 2
            Case "mid", "wav", "mp3", "rmi", "cda"   '歌曲
                Return 3
            Case "avi", "mpg", "mpeg", "ra", "ram", "wov", "asf"     '视频类型的文件
                Return 4
            Case Else
                Return 5
        End Select
    End Function

    Private Function GetDirectory() As String
        ' The month is not zero-padded, and each month gets its own folder under _FilePath.
        Dim Directory As String = CStr(Year(Now())) & "-" & CStr(Month(Now()))

        Directory = _FilePath & Directory
        If Not System.IO.Directory.Exists(HttpContext.Current.Server.MapPath(Directory)) Then
            ' The folder is created only when missing, so only the first upload in a month creates
            ' it.
            System.IO.Directory.CreateDirectory(HttpContext.Current.Server.MapPath(Directory)).Create()
        End If


        Directory = Directory & "/"
        Return Directory
    End Function

    Private Function GetFileName() As String
        Dim FileName As String
        Randomize()
        ' Rnd returns a value in [0, 1), so the suffix ranges from 0 to 998.
        Dim rnd_num As Integer = Int(999 * Rnd())
        ' The parts are joined without separators or zero padding.
        FileName = CStr(Year(Now())) & CStr(Month(Now())) & CStr(Day(Now())) & CStr(Hour(Now())) & CStr(Minute(Now())) & CStr(Second(Now())) & CStr(rnd_num)
        Return FileName
    End Function

    Private Function SaveFile(ByVal FileName As String) As Boolean
        Dim sPhysicalPath As String
        sPhysicalPath = HttpContext.Current.Server.MapPath(FileName)
        UpLoadFile.PostedFile.SaveAs(sPhysicalPath)

        ' Returns True once SaveAs completes. Failures in SaveAs surface as exceptions rather than
        ' as False.
        Return True
    End Function

    Private Function SucMsg() As String

        ' Uses the counts after this upload's increment. The continue link appears only while both
        ' counts are still below their limits.
        If OneUpNum < CInt(UserGroupSetting(10)) And DateUpNum < CInt(UserGroupSetting(11)) Then
            Return "文件上传成功,目前今天总共上传了" & DateUpNum & "个附件 [<a href=""ValviNixPostUpLoad.aspx?ForumID=" & _ForumConfig.ForumID & _
                    """>继续上传</a> ]"
        Else
            Return "文件上传成功！本次已达到上传数上限。"
        End If
    End Function

End Class
End Namespace
