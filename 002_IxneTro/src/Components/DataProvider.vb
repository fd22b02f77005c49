' Hands out one shared data-access object. On first use, or after the cached copy has been
' dropped, it loads a class by reflection from an assembly in the application's bin folder. It
' then caches that instance with a dependency on the assembly file.
Imports System.Web
Imports System.Web.Caching

Namespace Components

    Public Class DataProvider

        Shared Function Instance() As IIxneTroData
            Dim myCache As Cache = HttpContext.Current.Cache

            Dim objData As IIxneTroData
            If IsNothing(myCache("IIxneTroData")) Then
                Dim key As String = HttpContext.Current.Server.MapPath(HttpContext.Current.Request.ApplicationPath & "/bin/BrilaLia.dll")
                Dim key2 As String = "IxneTro.Data.IxneTroData"
                Try
                    ' The file dependency drops the entry when the assembly file changes, so the
                    ' next call builds a fresh instance.
                    myCache.Insert("IIxneTroData", System.Reflection.Assembly.LoadFrom(key).GetType(key2).GetConstructor(System.Type.EmptyTypes).Invoke(Nothing), New CacheDependency(key))
                Catch objException As Exception
                    HttpContext.Current.Response.Write(objException.ToString())
                    HttpContext.Current.Response.Write("<b>错误：</b> 不能加载文件： <code>" & key & "</code> 或者不能加载此文件中的 <code>" & key2 & "</code> 类。")
                    HttpContext.Current.Response.End()
                End Try
            End If
            objData = CType(myCache("IIxneTroData"), IIxneTroData)
            objData.SQLQuery = 0
            Return objData
        End Function

    End Class

End Namespace
