''' <summary>
''' Renders the sample GroupReport over the SQL Server stand-in:
''' RenderGroupReport FORMAT OUTDIR [OutputFormat]
''' </summary>
Module RenderGroupReport
    Function Main(args As String()) As Integer
        ' A format and an output directory are required, and a third argument, if given, becomes
        ' the OutputFormat device setting.
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: RenderGroupReport FORMAT OUTDIR [OutputFormat]")
            Return 1
        End If
        ' FindExtension returns Nothing when no concrete rendering extension in the engine
        ' assembly carries this name, so an unknown format stops here before any rendering.
        Dim extension As IRenderingExtension = FindExtension(args(0))
        If extension Is Nothing Then
            Console.Error.WriteLine("unknown format: " & args(0))
            Return 1
        End If

        Dim report As New GroupReport()
        ' The cast needs the report's default DataSource to be a SqlDataAdapter, whose select text
        ' and table mappings the returned adapter reuses.
        report.DataSource = StandInDatabase.CreateAdapter(CType(report.DataSource, SqlDataAdapter))
        Dim deviceInfo As New Hashtable()
        If args.Length > 2 Then
            deviceInfo("OutputFormat") = args(2)
        End If

        ' Each stream is kept in memory under its file name: the stream name with '/' made '_',
        ' then its extension or else the MIME subtype.
        Dim files As New List(Of KeyValuePair(Of String, MemoryStream))()
        Dim createStream As CreateStream =
            Function(name As String, fileExtension As String, encoding As Encoding, mimeType As String) As Stream
                Dim stream As New MemoryStream()
                If String.IsNullOrEmpty(fileExtension) Then
                    ' With no extension, the MIME subtype is used instead: "image/png" gives
                    ' "png". A MIME type without a slash makes IndexOf return -1, so the whole
                    ' type is used.
                    fileExtension = mimeType.Substring(mimeType.IndexOf("/"c) + 1)
                End If
                ' For example, stream "Images/chart" with extension "png" is stored as
                ' "Images_chart.png". Two streams with the same resulting name are both kept, and
                ' the later one overwrites the earlier file.
                files.Add(New KeyValuePair(Of String, MemoryStream)(name.Replace("/"c, "_"c) & "." & fileExtension, stream))
                Return stream
            End Function
        ' All streams stay in memory until Render reports success, so a failed render writes no
        ' files and creates no directory.
        If Not extension.Render(report, Nothing, deviceInfo, createStream) Then
            Console.Error.WriteLine("rendering failed")
            Return 1
        End If

        Directory.CreateDirectory(args(1))
        For Each file As KeyValuePair(Of String, MemoryStream) In files
            Dim path As String = IO.Path.Combine(args(1), file.Key)
            ' ToArray copies the whole buffer whatever the stream's position, so the renderer need
            ' not rewind.
            IO.File.WriteAllBytes(path, file.Value.ToArray())
            Console.WriteLine("{0} ({1} bytes)", path, file.Value.Length)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The engine's rendering extension whose ExtensionName is the given format, or Nothing.
    ''' </summary>
    Private Function FindExtension(format As String) As IRenderingExtension
        For Each type As Type In GetType(IRenderingExtension).Assembly.GetTypes()
            If GetType(IRenderingExtension).IsAssignableFrom(type) AndAlso Not type.IsAbstract Then
                ' Inherit is False, so only an ExtensionNameAttribute declared on the type itself
                ' counts.
                For Each attribute As ExtensionNameAttribute In type.GetCustomAttributes(GetType(ExtensionNameAttribute), False)
                    If attribute.Name = format Then
                        ' The first match in GetTypes order wins, and the type needs a
                        ' parameterless constructor.
                        Return CType(Activator.CreateInstance(type), IRenderingExtension)
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function
End Module
