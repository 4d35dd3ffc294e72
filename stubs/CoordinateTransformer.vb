' Stand-in for the PFTCoordinateTransformer library, a Windows component that is not served.
' Its settings string is the coordinate system as WKT and the transforms hand on to ProjNET.
' The coordinate system dialog is a plain input box asking for the WKT.
Namespace PFTCoordinateTransformer

    Public Enum CoordinateTransformerErrorCode
        ERR_NONE = 0
        ERR_GIS_SRVICE_FILE_CORRUPTED = 1
        ERR_GIS_SRVICE_MISSING_DEPENDENT_FILE = 2
        ERR_GIS_SRVICE_MISSING_FILE = 3
        ERR_INVALID_INPUT = 5
    End Enum

    Public Class CoordinateTransformer
        Private _sSettings As String = ""
        Private _oFromWGS84 As MathTransform
        Private _oToWGS84 As MathTransform

        Public Function ShowCoordinateSystemDialog() As Boolean
            Dim sWKT As String = Interaction.InputBox("Coordinate system as WKT", "Coordinate System", _sSettings)
            Return LoadTransformerSettings(sWKT) = CoordinateTransformerErrorCode.ERR_NONE
        End Function

        Public Function GetTransformerSettings(ByRef sSettings As String) As CoordinateTransformerErrorCode
            sSettings = _sSettings
            Return CoordinateTransformerErrorCode.ERR_NONE
        End Function

        Public Function LoadTransformerSettings(ByVal sSettings As String) As CoordinateTransformerErrorCode
            Try
                Dim oSystem As CoordinateSystem = New CoordinateSystemFactory().CreateFromWkt(sSettings)
                _oFromWGS84 = New CoordinateTransformationFactory().CreateFromCoordinateSystems(GeographicCoordinateSystem.WGS84, oSystem).MathTransform
                _oToWGS84 = New CoordinateTransformationFactory().CreateFromCoordinateSystems(oSystem, GeographicCoordinateSystem.WGS84).MathTransform
                _sSettings = sSettings
                Return CoordinateTransformerErrorCode.ERR_NONE
            Catch ex As Exception
                Return CoordinateTransformerErrorCode.ERR_INVALID_INPUT
            End Try
        End Function

        Public Sub TransformFromWGS84(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double)
            ' With no coordinate system loaded (a cancelled dialog, an unusable settings file) the outputs stay as they are.
            If _oFromWGS84 Is Nothing Then Exit Sub
            dX = dLng
            dY = dLat
            dZ = dAlt
            ' Late bound: ProjNET's Transform(ByRef x, y, z) and its tuple overload look alike to the compiler.
            CObj(_oFromWGS84).Transform(dX, dY, dZ)
        End Sub

        Public Sub TransformToWGS84(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByRef dLat As Double, ByRef dLng As Double, ByRef dAlt As Double)
            If _oToWGS84 Is Nothing Then Exit Sub
            dLng = dX
            dLat = dY
            dAlt = dZ
            CObj(_oToWGS84).Transform(dLng, dLat, dAlt)
        End Sub
    End Class

End Namespace
