' Stand-in for the GeoMedia host's geometry storage service: only the members that ObleRa calls.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Intergraph.GeoMedia.PClient

    Public Class GeometryStorageService

        ''' <summary>Writes the geometry into a byte array.</summary>
        Public Sub GeometryToStorage(ByVal Geometry As Object, ByRef Blob As Object)
            Using stream As New MemoryStream()
                Call New BinaryFormatter().Serialize(stream, Geometry)
                Blob = stream.ToArray()
            End Using
        End Sub

        ''' <summary>Reads a new geometry, equal to the stored one, back from the byte array.</summary>
        Public Sub StorageToGeometry(ByVal Blob As Object, ByRef Geometry As Object)
            Using stream As New MemoryStream(CType(Blob, Byte()))
                Geometry = New BinaryFormatter().Deserialize(stream)
            End Using
        End Sub

    End Class

End Namespace
