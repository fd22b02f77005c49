' Renders a select of every list returned by the data provider, opening with an empty-valued
' default option. The field name defaults to ValviNixLists and can be changed through Name.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Text

Imports IxneTro.ValviNixCheck
Imports IxneTro.Components

Namespace Controls
    Public Class ValviNixLists
        Inherits System.Web.UI.UserControl
        Private _DefaultText As String
        ''' <summary>
        ''' Has no setter here; whatever it holds is appended right after every option's value
        ''' attribute, so it applies to all options alike.
        ''' </summary>
        Private _Selected As String
        Private _Name As String = "ValviNixLists"

        Public WriteOnly Property DefaultText() As String
            Set(ByVal Value As String)
                _DefaultText = Value
            End Set
        End Property

        Public WriteOnly Property Name() As String
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Protected Overloads Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
            Dim ValviNixList As ValviNixList
            Dim strbuilder As New StringBuilder
            Dim ValviNixLists As Components.ValviNixLists
            Dim i As Integer
            ' The provider is fetched directly on each render rather than through a forum
            ' configuration, so this control needs no config set on it.
            Dim IIxneTroData As IIxneTroData = DataProvider.Instance()

            ValviNixLists = IIxneTroData.ValviNixLists

            strbuilder.Append("<select name=""" + _Name + """>")
            ' These line feeds only break the emitted markup into lines; they do not change what
            ' the browser shows.
            strbuilder.Append(Chr(10))
            strbuilder.Append("<option value="""">" + _DefaultText + "</option>")

            For i = 0 To ValviNixLists.Count - 1
                ValviNixList = CType(ValviNixLists.Item(i), Components.ValviNixList)
                ' The option value is ValviNixName and the visible text is ValviNixReadMe.
                strbuilder.Append("<option value=""" & ValviNixList.ValviNixName & """" & _Selected & ">" & ValviNixList.ValviNixReadMe & "</option>")
                strbuilder.Append(Chr(10))
            Next

            strbuilder.Append("</select>")

            Writer.Write(strbuilder.ToString)
        End Sub

    End Class
End Namespace
