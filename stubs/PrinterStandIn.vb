Imports System.Drawing.Printing
Imports HarmonyLib

''' <summary>
''' Stand-in for the printer's measurement Graphics: Mono's PrinterSettings.CreateMeasurementGraphics
''' throws NotImplementedException, so under Mono Install patches it to return a Graphics of the
''' virtual printer of stubs/gdi32.c (600 dpi). Call Install before the first method that measures
''' for the printer runs.
''' </summary>
Public Module PrinterStandIn

    Public Const Dpi As Single = 600

    Private _Installed As Boolean

    Public Sub Install()
        If _Installed Or Type.GetType("Mono.Runtime") Is Nothing Then Return
        Dim h As New Harmony("SellaVia.PrinterStandIn")
        h.Patch(AccessTools.Method(GetType(PrinterSettings), "CreateMeasurementGraphics", Type.EmptyTypes),
                New HarmonyMethod(GetType(PrinterStandIn), "CreateMeasurementGraphics"))
        _Installed = True
    End Sub

    Private Function CreateMeasurementGraphics(ByRef __result As Graphics) As Boolean
        Dim bm As New Bitmap(1, 1)
        bm.SetResolution(Dpi, Dpi)
        __result = Graphics.FromImage(bm)
        Return False
    End Function
End Module
