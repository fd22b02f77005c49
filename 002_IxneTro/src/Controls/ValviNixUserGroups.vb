' Renders a select of user groups from the given collection, marking as Selected any group whose
' ID equals SelectValue. IsMove drops the first group and the default option. Otherwise the
' default option, with value 0, comes first unless IsGrade is set. DataSource must be set before
' rendering.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.ValviNixCheck
Imports IxneTro.Components
Imports System.Text

Namespace Controls
    Public Class ValviNixUserGroups
        Inherits System.Web.UI.UserControl
        Private _DataSource As IxneTro.Components.ValviNixUserGroups
        Private _Name As String = "ValviNixUserGroup"
        Private _DefaultText As String = "任意"
        Private _IsMove As Boolean = False
        Private _IsGrade As Boolean = False
        ''' <summary>
        ''' Defaults to 0, so with no value set, a group with ID 0, if present, is the one marked
        ''' Selected.
        ''' </summary>
        Private _SelectValue As Integer

        Public WriteOnly Property DataSource() As IxneTro.Components.ValviNixUserGroups
            Set(ByVal Value As IxneTro.Components.ValviNixUserGroups)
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
        Public WriteOnly Property SelectValue() As Integer
            Set(ByVal Value As Integer)
                _SelectValue = Value
            End Set
        End Property

        Public WriteOnly Property IsGrade() As Boolean
            Set(ByVal Value As Boolean)
                _IsGrade = Value
            End Set
        End Property

        Protected Overloads Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
            Dim ValviNixUserGroup As ValviNixUserGroup
            Dim i, LoopStart As Integer
            Dim combo As New StringBuilder

            combo.Append("<Select name=""" + _Name + """>")

            ' With groups whose IDs are 1, 2 and 3, IsMove gives options 2 and 3 only. Without
            ' IsMove or IsGrade, the output is the default option 0 followed by 1, 2 and 3.
            If _IsMove Then
                LoopStart = 1
            Else
                LoopStart = 0
                If Not _IsGrade Then combo.Append("<Option Value=""0"">" + _DefaultText + "</Option>")
            End If

            ' With IsMove and one group or none, the loop runs zero times and the select is left
            ' empty.
            For i = LoopStart To _DataSource.Count - 1
                ValviNixUserGroup = CType(_DataSource.Item(i), ValviNixUserGroup)
                ' Every matching group is marked, so duplicate IDs equal to SelectValue produce
                ' more than one Selected option.
                If ValviNixUserGroup.UserGroupID = _SelectValue Then
                    combo.Append("<Option Value=""" + CStr(ValviNixUserGroup.UserGroupID) + """ Selected>" + ValviNixUserGroup.UserGroupName + "</Option>")
                Else
                    combo.Append("<Option Value=""" + CStr(ValviNixUserGroup.UserGroupID) + """>" + ValviNixUserGroup.UserGroupName + "</Option>")
                End If
            Next

            combo.Append("</Select>")

            Writer.Write(combo.ToString)
        End Sub
    End Class
End Namespace
