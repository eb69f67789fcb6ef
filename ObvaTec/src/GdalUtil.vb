' Builds an Envelope for a raster file from numbers returned by an external process found under
' the name "GdalExternal". The file name and the method name "GetImageGeoTransform" go to that
' process, and the first four values of its Double array reply become the envelope.
Imports ExternalProcessDriver
Imports NetTopologySuite.Geometries

Public Class GdalUtil
    Public Shared Function FromGdalDataset(ByVal file As String) As Envelope

        ' Stays all zeros when the process cannot be located or the reply is missing or has fewer
        ' than four values.
        Dim result As New Envelope(0, 0, 0, 0)
        Dim communicator As New GeoProcessCommunicator
        Dim scriptFilePath = ""
        If communicator.TryLocateExternalProcess("GdalExternal", scriptFilePath) Then
            Dim config As New PConfigWithFile With {
                .ProcessFile = scriptFilePath,
                .MethodName = "GetImageGeoTransform",
                .Filename = file}
            Dim affine = communicator.TransmitToProcess(Of Double())(config)
            If affine IsNot Nothing _
                AndAlso affine.Length > 3 Then
                ' Values go in by position as the constructor's x1, x2, y1, y2, and any elements
                ' after the fourth are ignored.
                result = New Envelope(affine(0), affine(1), affine(2), affine(3))
            End If
        End If
        Return result

    End Function
End Class
