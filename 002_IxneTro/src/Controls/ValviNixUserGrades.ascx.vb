' Renders a select of user grades from the caller's DataSource, named by Name, and marks the grade
' equal to SelectValue. With IsMove, both the default option and the data source's first entry are
' left out. Otherwise a default option with value 0 and the DefaultText label comes first.
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Utils
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixUserGrades
          Inherits UserControl

          Private _DataSource As IxneTro.Components.ValviNixUserGrades
          Private _Name As String = "ValviNixUserGrade"
          Private _DefaultText As String = "任意"
          Private _IsMove As Boolean = False
          ''' <summary>
          ''' Defaults to 0 when never set, so an entry whose UserGrade is 0 is marked. The default
          ''' option itself is never marked.
          ''' </summary>
          Private _SelectValue As Byte

          Public WriteOnly Property DataSource() As IxneTro.Components.ValviNixUserGrades
               Set(ByVal Value As IxneTro.Components.ValviNixUserGrades)
                    _DataSource = Value
               End Set
          End Property

          Public WriteOnly Property Name() As String
               Set(ByVal Value As String)
                    _Name = Value
               End Set
          End Property

          Public WriteOnly Property DefaultText() As String
               Set(ByVal Value As String)
                    _DefaultText = Value
               End Set
          End Property

          Public WriteOnly Property IsMove() As Boolean
               Set(ByVal Value As Boolean)
                    _IsMove = Value
               End Set
          End Property

          Public WriteOnly Property SelectValue() As Byte
               Set(ByVal Value As Byte)
                    _SelectValue = Value
               End Set
          End Property

          Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
               Dim i As Integer, ii As Integer, Temp As IxneTro.Components.ValviNixUserGrade
               Dim tempVar As New StringBuilder
               tempVar.Append("<Select name=""" & _Name & """>")
               If _IsMove Then
                    ' Starting at index 1 drops the first grade: for grades 0, 1 and 2 in that
                    ' order, IsMove renders only 1 and 2.
                    ii = 1
               Else
                    ii = 0
                    tempVar.Append("<Option Value=""0"">" & _DefaultText & "</Option>")
               End If
               ' DataSource must be set before rendering, since Count on Nothing throws.
               For i = ii To _DataSource.Count - 1
                    Temp = CType(_DataSource(i), IxneTro.Components.ValviNixUserGrade)
                    If Temp.UserGrade = _SelectValue Then
                         tempVar.Append("<Option Value=""" & CStr(Temp.UserGrade) & """ Selected>" & Temp.UserGradeName & "</Option>")
                    Else
                         tempVar.Append("<Option Value=""" & CStr(Temp.UserGrade) & """>" & Temp.UserGradeName & "</Option>")
                    End If
               Next
               tempVar.Append("</Select>")
               Writer.Write(tempVar.ToString())
          End Sub

     End Class

End Namespace
