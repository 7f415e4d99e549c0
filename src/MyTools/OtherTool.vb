' Draws a flag image with GDI+ and sends it as the current ASP.NET response. A red field, a blue
' top-left quarter, a white disc and twelve white rays are painted, then the bitmap is saved as
' GIF to a memory stream whose bytes replace the response content before the response ends; an
' exception's message is written instead.
Imports System.Math
Imports System.Web.HttpContext

Namespace MyTools
''' 其他功能
Public Class OtherTool
    Public Shared Sub DrawROCFlag()
        ' Each design coordinate, on a 164 by 110 grid, is multiplied by this scale, giving a 328
        ' by 220 bitmap.
        Dim imageScal As Integer = 2
        Dim canvasWidth = 164 * imageScal
        Dim canvasHeight As Integer = 110 * imageScal
        Dim ROCBMP As System.Drawing.Bitmap = Nothing
        Dim g As System.Drawing.Graphics = Nothing

        Try
            ROCBMP = New System.Drawing.Bitmap(canvasWidth, canvasHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            g = System.Drawing.Graphics.FromImage(ROCBMP)

            ' Draw RECTANGE Red
            g.FillRectangle(System.Drawing.Brushes.Red, 0, 0, canvasWidth, canvasHeight) ' red backgound

            ' Draw RECTANGE Blue
            g.FillRectangle(System.Drawing.Brushes.Blue, 0, 0, CInt(canvasWidth * 0.5), CInt(canvasHeight * 0.5))  ' blue rectangle

            ' A 96-sided polygon stands in for the disc of radius 10 units around (41, 26).
            Dim sunEdges = 96
            Dim sunPoints(sunEdges - 1) As System.Drawing.Point
            Dim theAngle As Single
            Dim i, j As Integer
            ' Draw CIRCLE
            For i = 0 To sunEdges - 1
                theAngle = i * 3.1415927F / sunEdges * 2
                sunPoints(i).X = (41.0 + 10 * Cos(theAngle)) * imageScal
                sunPoints(i).Y = (26.0 + 10 * Sin(theAngle)) * imageScal
            Next
            g.FillPolygon(System.Drawing.Brushes.White, sunPoints)


            ' side circle
            Dim pointsEachCirc = 9
            Dim pointsEachArray(pointsEachCirc - 1) As System.Drawing.Point

            Dim theAngle1 As Single, theAngle2 As Single
            For j = 0 To 11
                ' Rays sit every 30 degrees; each one's base runs along radius 12.5 from 10
                ' degrees before to 10 degrees after its angle.
                theAngle = j * 3.1415927F / 6
                theAngle1 = theAngle - 2 * 3.1415927F / 360 * 10 ' 10 degrees
                theAngle2 = theAngle + 2 * 3.1415927F / 360 * 10
                For i = 0 To pointsEachCirc - 1
                    ' Dividing by pointsEachCirc - 2, which is 7, brings point 7 to the arc's far
                    ' end; point 8 is then replaced by the tip.
                    pointsEachArray(i).X = (41.0 + 12.5 * Cos(theAngle1 + (theAngle2 - theAngle1) / (pointsEachCirc - 2) * i)) * imageScal
                    pointsEachArray(i).Y = (26.0 + 12.5 * Sin(theAngle1 + (theAngle2 - theAngle1) / (pointsEachCirc - 2) * i)) * imageScal
                Next
                pointsEachArray(pointsEachCirc - 1).X = (41.0 + 20 * Cos(theAngle)) * imageScal
                pointsEachArray(pointsEachCirc - 1).Y = (26.0 + 20 * Sin(theAngle)) * imageScal

                g.FillPolygon(System.Drawing.Brushes.White, pointsEachArray)

            Next

            ' *** create a memory stream and save the image to it.
            Dim ms As New IO.MemoryStream()
            ROCBMP.Save(ms, System.Drawing.Imaging.ImageFormat.Gif)

            Current.Response.ClearContent()
            Current.Response.ContentType = "image/gif"
            Current.Response.BinaryWrite(ms.ToArray())
            Current.Response.End()

        Catch ex As Exception
            Current.Response.Write(ex.Message)
        Finally
            g.Dispose()
            ROCBMP.Dispose()
        End Try
    End Sub

End Class
End Namespace
