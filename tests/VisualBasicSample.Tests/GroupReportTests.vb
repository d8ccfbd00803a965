''' <summary>
''' Renders GroupReport to HTML over the adapter from StandInDatabase.CreateAdapter and compares the
''' page's visible text with the expected category, subcategory and product listing. VisibleText
''' reduces the captured page to words, and Products builds each subcategory's expected block from
''' flat rows of four values.
''' </summary>
Public Class GroupReportTests
    ''' <summary>
    ''' The visible text of an HTML page, in order, one space between texts.
    ''' </summary>
    Private Shared Function VisibleText(html As String) As String
        ' Text before the first "<body" is dropped, so the head does not count. A page without a
        ' body makes IndexOf return -1, and Substring then throws.
        Dim body As String = html.Substring(html.IndexOf("<body"))
        body = Regex.Replace(body, "<script.*?</script>", " ", RegexOptions.Singleline)
        ' Tags become spaces so adjacent cells stay apart, then whitespace runs collapse: "<td>Sun
        ' Cap</td><td>CA-SUN-U</td>" gives "Sun Cap CA-SUN-U".
        Return Regex.Replace(Regex.Replace(body, "<[^>]+>", " "), "\s+", " ").Trim()
    End Function

    Private Shared Function Products(subCategory As String, ParamArray rows As Object()) As String
        Dim text As New StringBuilder(subCategory & " Name Product No. Color ListPrice")
        ' Rows are read four at a time as name, number, color and price, so the row count must be
        ' a multiple of four.
        For i As Integer = 0 To rows.Length - 1 Step 4
            ' A Nothing color drops the color and its space. The price uses the current culture's
            ' currency, so under en-US "Winter Cap", "CA-WIN-U", Nothing, 14.5D gives " Winter Cap
            ' CA-WIN-U $14.50".
            text.AppendFormat(" {0} {1}{2} {3:C2}", rows(i), rows(i + 1), If(rows(i + 2) Is Nothing, "", " " & CStr(rows(i + 2))), rows(i + 3))
        Next
        Return text.ToString()
    End Function

    <Fact>
    Public Sub GroupReportShowsEachCategoryWithItsSubcategoriesAndPricedProducts()
        Dim report As New GroupReport()
        report.DataSource = StandInDatabase.CreateAdapter(CType(report.DataSource, SqlDataAdapter))
        Dim page As New MemoryStream()
        Dim createStream As CreateStream =
            Function(name As String, extension As String, encoding As Encoding, mimeType As String) As Stream
                ' Only the stream named HtmlPage is captured, and every other stream goes to a
                ' discarded buffer.
                Return If(name = "HtmlPage", page, New MemoryStream())
            End Function

        Assert.True(CType(New HtmlRenderingExtension(), IRenderingExtension).Render(report, Nothing, Nothing, createStream))

        Dim expected As String = String.Join(" ",
            "Apparel", Products("Caps", "Sun Cap", "CA-SUN-U", "Yellow", 9.99D, "Winter Cap", "CA-WIN-U", Nothing, 14.5D),
            Products("Vests", "Wind Vest", "VE-WND-M", "Orange", 49.99D, "Rain Vest", "VE-RAN-L", "Grey", 54D),
            "Cycles", Products("Touring Cycles", "Long Haul 1", "TO-LH01-56", "Blue", 1349D, "Long Haul 2", "TO-LH02-58", "Silver", 1525D),
            Products("Trail Cycles", "Ridgeback 200", "TC-R200-48", "Green", 849.99D, "Ridgeback 300", "TC-R300-52", "Black", 1199D,
                "Gravel Fox", "TC-GF10-50", Nothing, 999.5D),
            "Gear", Products("Lamps", "Beam Lamp", "LA-BEAM", "Black", 29.95D, "Glow Lamp", "LA-GLOW", Nothing, 19D),
            Products("Pumps", "Floor Pump", "PU-FLR-24", "Red", 34.99D, "Mini Pump", "PU-MIN-8", "Black", 17.99D))
        Assert.Equal(expected, VisibleText(Encoding.UTF8.GetString(page.ToArray())))
    End Sub
End Class
