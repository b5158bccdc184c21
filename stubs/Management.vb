' Stand-in for WMI (System.Management), which Mono does not implement: only the members that
' lorravik.services calls. Every property of every instance answers with this machine's id
' written as a number, which also reads as a set flag.
Imports System.Collections.Generic
Imports System.IO

Namespace System.Management
    Public Class ManagementClass
        Public Sub New(path As String)
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return New ManagementObjectCollection From {New ManagementObject()}
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObject
        Default Public ReadOnly Property Properties(name As String) As PropertyData
            Get
                Dim id As String = If(File.Exists("/etc/machine-id"), File.ReadAllText("/etc/machine-id").Trim(), "1")
                Return New PropertyData With {.Value = Convert.ToUInt64(id.Substring(0, Math.Min(15, id.Length)), 16).ToString()}
            End Get
        End Property
    End Class

    Public Class PropertyData
        Public Property Value As Object
    End Class
End Namespace
