' Exposes a COM command that stores the host GeoMedia Application in a module-level field on
' Initialize, shows the frmGM2GeoJSON dialog modally on Activate, and releases that reference on
' Terminate.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports Intergraph.GeoMedia
Imports Intergraph.GeoMedia.GeoMedia
Imports System.Reflection

<ComVisible(True)> <ProgIdAttribute("ObleRa.GM2GeoJSON")> Public Class GM2GeoJSON

#Region "ICallback Interface Implementation"

  Public Sub Initialize(ByVal objApplication As Object,
                        ByVal objViewListeners As Object)

    objGMApp = CType(objApplication, Intergraph.GeoMedia.GeoMedia.Application)

  End Sub

  Public Sub Activate()

    Dim frmDialog As frmGM2GeoJSON = New frmGM2GeoJSON()
    ' ShowDialog blocks until the form closes, so Dispose runs only after the user finishes.
    frmDialog.ShowDialog()
    frmDialog.Dispose()
    frmDialog = Nothing

  End Sub

  Public Sub Terminate()

    ' Skips the release when Initialize never stored an application.
    If Not IsNothing(objGMApp) Then
      Marshal.ReleaseComObject(objGMApp)
    End If
    objGMApp = Nothing
    System.GC.Collect()
    System.GC.WaitForPendingFinalizers()

  End Sub

  Public Function CanEnable() As Boolean

    Return True

  End Function

  Public Function Help() As Boolean

    Return False

  End Function

#End Region

End Class

Friend Module modGM2GeoJSON

      ''' <summary>
      ''' Nothing before Initialize and again after Terminate.
      ''' </summary>
      Friend objGMApp As Intergraph.GeoMedia.GeoMedia.Application

End Module
