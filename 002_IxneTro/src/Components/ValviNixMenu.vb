' Holds one menu entry with its name, URL and several small numeric settings, plus ValviNixMenus
' as its list. ClassOrders, MenuOrders, MenuDepth and IsShow are Bytes, so each holds 0 to 255.
' MenuKey is a Short, limited to -32768 to 32767. Nothing here sorts or nests entries, so any
' ordering by these values is left to the code that reads the list.
Imports System.Web
Imports System.Web.Caching
Namespace Components
Public Class ValviNixMenu
Private _MenuID As Integer
Private _MenuName,_MenuUrl As String
Private _ClassOrders,_MenuOrders,_MenuDepth As Byte
Private _MenuKey As Short
Private _IsShow As Byte

Public Property MenuID() As Integer
Get
    Return(Me._MenuID)
End Get
Set(ByVal Value As Integer)
    Me._MenuID=Value
End Set
End Property
Public Property MenuName() As String
Get
    Return(Me._MenuName)
End Get
Set(ByVal Value As String)
    Me._MenuName=Value
End Set
End Property
Public Property MenuUrl() As String
Get
    Return(Me._MenuUrl)
End Get
Set(ByVal Value As String)
    Me._MenuUrl=Value
End Set
End Property
Public Property ClassOrders() As Byte
Get
    Return(Me._ClassOrders)
End Get
Set(ByVal Value As Byte)
    Me._ClassOrders=Value
End Set
End Property
Public Property MenuOrders() As Byte
Get
    Return(Me._MenuOrders)
End Get
Set(ByVal Value As Byte)
    Me._MenuOrders=Value
End Set
End Property
Public Property MenuDepth() As Byte
Get
    Return(Me._MenuDepth)
End Get
Set(ByVal Value As Byte)
    Me._MenuDepth=Value
End Set
End Property
Public Property MenuKey() As Short
Get
    Return(Me._MenuKey)
End Get
Set(ByVal Value As Short)
    Me._MenuKey=Value
End Set
End Property
Public Property IsShow() As Byte
Get
    Return(Me._IsShow)
End Get
Set(ByVal Value As Byte)
    Me._IsShow=Value
End Set
End Property
End Class


''' <summary>
''' Untyped ArrayList of ValviNixMenu items.
''' </summary>
Public Class ValviNixMenus
Inherits ArrayList
End Class
End Namespace
