' The project's geometry: points, angles and the grids of Great Britain and Ireland.
Namespace Global
    Public Module pelritoMaths

        Public Function asRads(ByVal dDegrees As Double) As Double
            Return dDegrees * Math.PI / 180
        End Function

        Public Class dPT3d
            Public X As Double
            Public Y As Double
            Public Z As Double

            Public Sub New()
            End Sub

            Public Sub New(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double)
                X = dX
                Y = dY
                Z = dZ
            End Sub

            Public Function asXYZ() As String
                Return X & "," & Y & "," & Z
            End Function
        End Class

        ''' <summary>
        ''' Transforms WGS84 latitude, longitude and height to one coordinate system of the file passed to
        ''' SetCoordSystem, which holds a line "id=WKT" for each system; ProjNET does the arithmetic.
        ''' </summary>
        Public Class UKCoordSys
            Private _oToGrid As MathTransform
            Private _oFromGrid As MathTransform

            Public Function SetCoordSystem(ByVal iSysID As Integer, ByVal sFile As String) As Boolean
                Try
                    For Each sLine As String In File.ReadAllLines(sFile)
                        If sLine.StartsWith(iSysID & "=") Then
                            Dim oGrid As CoordinateSystem = New CoordinateSystemFactory().CreateFromWkt(sLine.Substring(sLine.IndexOf("=") + 1))
                            _oToGrid = New CoordinateTransformationFactory().CreateFromCoordinateSystems(GeographicCoordinateSystem.WGS84, oGrid).MathTransform
                            _oFromGrid = New CoordinateTransformationFactory().CreateFromCoordinateSystems(oGrid, GeographicCoordinateSystem.WGS84).MathTransform
                            Return True
                        End If
                    Next
                Catch ex As Exception
                End Try
                Return False
            End Function

            Public Sub LatLngAltToENZ(ByVal dLat As Double, ByVal dLng As Double, ByVal dAlt As Double, ByRef dE As Double, ByRef dN As Double, ByRef dZ As Double)
                dE = dLng
                dN = dLat
                dZ = dAlt
                ' Late bound: ProjNET's Transform(ByRef x, y, z) and its tuple overload look alike to the compiler.
                CObj(_oToGrid).Transform(dE, dN, dZ)
            End Sub

            Public Sub ENZToLatLngAlt(ByVal dE As Double, ByVal dN As Double, ByVal dZ As Double, ByRef dLat As Double, ByRef dLng As Double, ByRef dAlt As Double)
                dLng = dE
                dLat = dN
                dAlt = dZ
                CObj(_oFromGrid).Transform(dLng, dLat, dAlt)
            End Sub
        End Class

    End Module
End Namespace
