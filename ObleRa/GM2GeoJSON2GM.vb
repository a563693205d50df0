''' <summary>
''' Converts GeoMedia geometries, single records and whole recordsets into GeoJSON text, and parses
''' GeoJSON geometry text back into GeoMedia geometry objects. Output is built by concatenating
''' strings, and input is read by searching strings. On export, Recordset2GeojsonObject walks the
''' records, and Record2GeojsonObject pairs the geometry field with the other fields written by
''' RecordAttributes2GeojsonProperties. Geometry2GeojsonObject decodes a storage BLOB and hands its
''' parts to SimpleGeometry2Geojson and Point2Geojson for the coordinate text. On import,
''' GetGeojsonTypeAndCleanGeojsonData returns the lower-cased type and the stripped coordinate text,
''' and GeojsonObject2Geometry splits that text, rebuilding small GeoJSON strings for multi-part
''' input and calling itself on each. No state is kept between calls, but the record functions move
''' the cursor of the recordset they are given.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("ObleRa.GMGeoJSON2GM")>
Public Module GM2GeoJSON2GM
    ' Module to export GeoMedia geometries to GeoJSON and import GeoJSON geometries into GeoMedia
    <Flags>
    Private Enum GeometryType
        ''' <summary>
        ''' The values are distinct bits so GetGeometryCollectionType can OR together the kinds it
        ''' meets; a collection of points and polygons yields 1 Or 4 = 5, which equals none of the
        ''' three names and is therefore written as a GeometryCollection.
        ''' </summary>
        Point = 1
        LineString = 2
        Polygon = 4
    End Enum
    ''' <summary>
    ''' Returns one GeoJSON geometry object as text, opened with a brace here and closed with a
    ''' brace just before returning. The storage service decodes the BLOB, the Type string the
    ''' geometry reports picks the GeoJSON type, and SimpleGeometry2Geojson supplies the coordinate
    ''' text, to which this function adds the outermost brackets. NumDigitsAfterDecimal and IncludeZ
    ''' pass unchanged down to Point2Geojson. Unsupported types raise an exception carrying a
    ''' resource message instead of returning partial text.
    ''' </summary>
    Public Function Geometry2GeojsonObject(ByVal GeometryBLOB As Object, _
                                           Optional ByVal NumDigitsAfterDecimal As Integer = 3, _
                                           Optional ByVal IncludeZ As Boolean = False) As String
        '
        '******************************************************************
        'This is where the action is:
        '
        'Convert from the GM geometric type to the equivalent simple GeoJSON
        'geometric types

        'First create the IGeometryStorageService object.
        Dim oGSS As Intergraph.GeoMedia.PClient.GeometryStorageService
        ' Receives the decoded geometry from StorageToGeometry; being declared As Object, its
        ' Type, Count and Item members are resolved at run time.
        Dim oGeom As Object = Nothing
        Dim oGC As Object
        ' Each branch below appends the type member and either coordinates or geometries to this
        ' opening text, and the closing brace is added only at the end.
        Dim strGJSOutputString As String = "{" & vbCrLf
        Dim oGeometryCollType As GeometryType
        '
        Dim i As Integer
        '
        oGSS = New Intergraph.GeoMedia.PClient.GeometryStorageService
        '
        'use the Storage service to convert the GeometryBLOB to a geometry object.
        oGSS.StorageToGeometry(GeometryBLOB, oGeom)
        '
        Select Case oGeom.Type
            ' All three point types are written as a GeoJSON Point from the origin alone, so any
            ' orientation or text carried by the last two is not exported.
            Case "PointGeometry", "OrientedPointGeometry", "TextPointGeometry"
                '
                strGJSOutputString = strGJSOutputString & _
                                        "  ""type"": ""Point""," & vbCrLf & _
                                        "  ""coordinates"": [" & SimpleGeometry2Geojson(oGeom, NumDigitsAfterDecimal, IncludeZ) & "]" & vbCrLf
                '
            Case "LineGeometry", "ArcGeometry", "PolylineGeometry", "CompositePolylineGeometry"
                '
                strGJSOutputString = strGJSOutputString & _
                                        "  ""type"": ""LineString""," & vbCrLf & _
                                        "  ""coordinates"": [ " & SimpleGeometry2Geojson(oGeom, NumDigitsAfterDecimal, IncludeZ) & " ]" & vbCrLf
                '
            Case "PolygonGeometry", "CompositePolygonGeometry", "BoundaryGeometry"
                ' The ring list from SimpleGeometry2Geojson gets one more pair of brackets, so
                ' with zero digits a triangle is written as [ [[0, 0], [1, 0], [0, 1]] ], an array
                ' holding one ring.
                strGJSOutputString = strGJSOutputString & _
                                        "  ""type"": ""Polygon""," & vbCrLf & _
                                        "  ""coordinates"": [ " & SimpleGeometry2Geojson(oGeom, NumDigitsAfterDecimal, IncludeZ) & " ]" & vbCrLf
            Case "GeometryCollection"
                'Could be a MultiPoint, a MultiLineString, a MultiPolygon or a mix of several geometry types
                'A mix of several geometry types is exported as a GeometryCollection
                oGC = oGeom
                ' The collection is classified once, by ORing a bit for each member kind, so the
                ' choice between a Multi type and a mixed collection rests on all members rather
                ' than the first.
                oGeometryCollType = GetGeometryCollectionType(oGC)
                ' The three single cases match when all members that set a bit are of one kind; a
                ' result of 0, from an empty collection or one of unrecognised types, falls to
                ' Case Else like a mixed one.
                Select Case oGeometryCollType
                    Case GeometryType.Point
                        ' The enum name supplies the suffix, so Point becomes MultiPoint; each
                        ' member is bracketed on its own, giving [ [1, 2], [3, 4] ] for two points
                        ' with zero digits.
                        strGJSOutputString = strGJSOutputString & _
                                                "  ""type"": ""Multi" & oGeometryCollType.ToString & """," & vbCrLf & _
                                                "  ""coordinates"": [ "
                        ' Items are indexed from 1; members 1 to Count-1 get a trailing separator
                        ' and the last one is written after the loop without it, so no comma is
                        ' left before the closing bracket.
                        For i = 1 To oGC.Count - 1
                            strGJSOutputString = strGJSOutputString & "[" & SimpleGeometry2Geojson(oGC.Item(i), NumDigitsAfterDecimal, IncludeZ) & "], "
                        Next i
                        strGJSOutputString = strGJSOutputString & "[" & SimpleGeometry2Geojson(oGC.Item(oGC.Count), NumDigitsAfterDecimal, IncludeZ) & "] ]" & vbCrLf
                        '
                    Case GeometryType.LineString
                        ' Each member line's vertex list receives its own bracket pair, e.g. [
                        ' [[0, 0], [1, 1]], [[2, 2], [3, 3]] ] for two two-vertex lines.
                        strGJSOutputString = strGJSOutputString & _
                                                "  ""type"": ""Multi" & oGeometryCollType.ToString & """," & vbCrLf & _
                                                "  ""coordinates"": [ "
                        For i = 1 To oGC.Count - 1
                            strGJSOutputString = strGJSOutputString & "[" & SimpleGeometry2Geojson(oGC.Item(i), NumDigitsAfterDecimal, IncludeZ) & "], "
                        Next i
                        strGJSOutputString = strGJSOutputString & "[" & SimpleGeometry2Geojson(oGC.Item(oGC.Count), NumDigitsAfterDecimal, IncludeZ) & "] ]" & vbCrLf
                        '
                    Case GeometryType.Polygon
                        ' Each member polygon's ring list is bracketed once more, making it a full
                        ' polygon array, so each vertex ends up four brackets deep inside the
                        ' MultiPolygon coordinates.
                        strGJSOutputString = strGJSOutputString & _
                                                "  ""type"": ""Multi" & oGeometryCollType.ToString & """," & vbCrLf & _
                                                "  ""coordinates"": [ "
                        For i = 1 To oGC.Count - 1
                            strGJSOutputString = strGJSOutputString & "[" & SimpleGeometry2Geojson(oGC.Item(i), NumDigitsAfterDecimal, IncludeZ) & "], "
                        Next i
                        strGJSOutputString = strGJSOutputString & "[" & SimpleGeometry2Geojson(oGC.Item(oGC.Count), NumDigitsAfterDecimal, IncludeZ) & "] ]" & vbCrLf
                        '
                    Case Else
                        ' A mixed collection uses the geometries member instead of coordinates,
                        ' and each entry is a complete geometry object separated by a comma and a
                        ' line break.
                        strGJSOutputString = strGJSOutputString & _
                                                "  ""type"": ""GeometryCollection""," & vbCrLf & _
                                                "  ""geometries"": [ " & vbCrLf
                        Dim oMemberBLOB As Object = Nothing
                        '
                        For i = 1 To oGC.Count - 1
                            ' Each member of a mixed collection is turned back into a storage BLOB
                            ' and passed through Geometry2GeojsonObject, so it is written as a
                            ' complete object with its own type and coordinates. oMemberBLOB is
                            ' reused as the output argument for every member.
                            oGSS.GeometryToStorage(oGC.Item(i), oMemberBLOB)
                            '
                            strGJSOutputString = strGJSOutputString & Geometry2GeojsonObject(oMemberBLOB, NumDigitsAfterDecimal, IncludeZ) & "," & vbCrLf
                        Next
                        '
                        oGSS.GeometryToStorage(oGC.Item(oGC.Count), oMemberBLOB)
                        '
                        strGJSOutputString = strGJSOutputString & Geometry2GeojsonObject(oMemberBLOB, NumDigitsAfterDecimal, IncludeZ) & " ]" & vbCrLf
                        '
                End Select
                '
            Case "RasterGeometry", "RectangleGeometry"
                'Raise some form of warning!
                'we could try to convert this to Polygon, but it may just as well be better to refuse this and abort the conversion, I think
                Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgGeometryTypeNotSupported)
                '
            Case Else
                'We have some other non-supported geometry type => Raise some form of warning!
                Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgGeometryTypeUnknown)
        End Select
        '
        '******************************************************************
        '
        oGSS = Nothing
        '
        Geometry2GeojsonObject = strGJSOutputString & "}"
        '
    End Function
    '
    '
    Public Function Record2GeojsonObject(ByVal Recordset As Object, _
                                         ByVal Bookmark As Object, _
                                         ByVal GeometryFieldName As String, _
                                         Optional ByVal NumDigitsAfterDecimal As Integer = 3, _
                                         Optional ByVal IncludeZ As Boolean = False) As String
        '
        Recordset.Bookmark = Bookmark
        ' Moves the recordset onto Bookmark and formats that current record, so afterwards the
        ' caller's cursor stays on the bookmarked row.
        Record2GeojsonObject = Record2GeojsonObject(Recordset, GeometryFieldName, NumDigitsAfterDecimal, IncludeZ)
        '
    End Function
    '
    Public Function Record2GeojsonObject(ByVal Recordset As Object, _
                                         ByVal GeometryFieldName As String, _
                                         Optional ByVal NumDigitsAfterDecimal As Integer = 3, _
                                         Optional ByVal IncludeZ As Boolean = False) As String
        '
        Dim strGJSOutputString As String
        '
        strGJSOutputString = "{" & vbCrLf & _
                 "  ""type"": ""Feature""," & vbCrLf & _
                 "  ""geometry"": " & Geometry2GeojsonObject(Recordset(GeometryFieldName).Value, NumDigitsAfterDecimal, IncludeZ) & "," & vbCrLf & _
                 "  ""properties"": { " & vbCrLf & _
                             RecordAttributes2GeojsonProperties(Recordset) & vbCrLf & _
                 "  }" & vbCrLf & _
                 "}"
        '
        Record2GeojsonObject = strGJSOutputString
        '
    End Function
    '
    Public Function Recordset2GeojsonObject(ByVal Recordset As Object, _
                                            ByVal GeometryFieldName As String, _
                                            Optional ByVal NumDigitsAfterDecimal As Integer = 3, _
                                            Optional ByVal IncludeZ As Boolean = False) As String
        ''
        Dim strTemp As String
        '      
        If Recordset.RecordCount > 0 Then
            ' The header is written only when at least one record exists; an empty recordset
            ' raises errmsgEmptyRecordset instead of producing a collection with no features.
            strTemp = "{" & vbCrLf & _
                        """type"": ""FeatureCollection""," & vbCrLf & _
                        """features"": [" & vbCrLf
            '
            Recordset.MoveFirst()
            '
            Do While Not Recordset.EOF
                ' Every feature is followed by a comma and a line break, and the comma after the
                ' last one is removed after the loop, so the loop needs no test for the last
                ' record.
                strTemp = strTemp & _
                          Record2GeojsonObject(Recordset, GeometryFieldName, NumDigitsAfterDecimal, IncludeZ) & "," & _
                          vbCrLf
                ' The loop leaves the recordset at EOF, so a caller that needs its earlier
                ' position has to restore it.
                Recordset.MoveNext()
            Loop
            '
            strTemp = strTemp.TrimEnd
            ' TrimEnd first removes the trailing CR and LF so that Left cuts the comma after the
            ' final feature: text ending in "}," plus a line break becomes text ending in "}".
            strTemp = Left(strTemp, Len(strTemp) - 1)
            '
            Recordset2GeojsonObject = strTemp & _
                                      vbCrLf & _
                                      "  ]" & vbCrLf & _
                                      "}"
        Else
            'Empty recordset 
            Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgEmptyRecordset)
        End If
        '
    End Function
    '
    Private Function SimpleGeometry2Geojson(ByVal GeometryObject As Object, _
                                            ByVal NumDigitsAfterDecimal As Integer, _
                                            ByVal IncludeZ As Boolean) As String
        Dim i As Integer
        Dim strReturnValue As String
        '
        Select Case GeometryObject.Type
            ' A point yields bare numbers without brackets, e.g. 1.500, 2.000 with three digits,
            ' and the caller adds the brackets its context needs. The line and arc case below uses
            ' only Start and End, so an arc is exported as a straight two-point segment.
            Case "PointGeometry", "OrientedPointGeometry", "TextPointGeometry"
                '
                SimpleGeometry2Geojson = Point2Geojson(GeometryObject.Origin(), NumDigitsAfterDecimal, IncludeZ)
                '
            Case "LineGeometry", "ArcGeometry"
                '
                SimpleGeometry2Geojson = "[" & Point2Geojson(GeometryObject.Start(), NumDigitsAfterDecimal, IncludeZ) & "]" & _
                                         ", " & _
                                         "[" & Point2Geojson(GeometryObject.End(), NumDigitsAfterDecimal, IncludeZ) & "]"
                '
            Case "PolylineGeometry"
                '
                strReturnValue = ""
                ' Points are indexed from 1; vertices 1 to Count-1 get a trailing separator and
                ' the last one is appended after the loop, so three vertices give [0, 0], [1, 0],
                ' [1, 1] with zero digits. A single-vertex polyline skips the loop and returns
                ' just that vertex.
                For i = 1 To GeometryObject.Points.Count - 1
                    strReturnValue = strReturnValue & _
                                     "[" & Point2Geojson(GeometryObject.Points(i), NumDigitsAfterDecimal, IncludeZ) & "]" & _
                                     ", "
                Next i
                '
                SimpleGeometry2Geojson = strReturnValue & _
                                         "[" & Point2Geojson(GeometryObject.Points(GeometryObject.Points.Count), NumDigitsAfterDecimal, IncludeZ) & "]"
                '
            Case "CompositePolylineGeometry"
                '
                strReturnValue = ""
                ' Each part is converted recursively and their vertex lists are joined with commas
                ' into one flat list, so the composite is exported as a single line rather than
                ' one line per part.
                For i = 1 To GeometryObject.Count - 1
                    strReturnValue = strReturnValue & _
                                     SimpleGeometry2Geojson(GeometryObject.Item(i), NumDigitsAfterDecimal, IncludeZ) & _
                                     ", "
                Next i
                '
                SimpleGeometry2Geojson = strReturnValue & _
                                         SimpleGeometry2Geojson(GeometryObject.Item(GeometryObject.Count), NumDigitsAfterDecimal, IncludeZ)
                '
            Case "PolygonGeometry"
                '
                strReturnValue = "["
                ' A polygon becomes one ring: this opening bracket and the double closing bracket
                ' after the last vertex enclose the vertex list, so three vertices give [[0, 0],
                ' [1, 0], [0, 1]]. The vertices are written as stored, with no closing vertex
                ' added.
                For i = 1 To GeometryObject.Points.Count - 1
                    strReturnValue = strReturnValue & _
                                 "[" & Point2Geojson(GeometryObject.Points(i), NumDigitsAfterDecimal, IncludeZ) & "]" & _
                                 ", "
                Next i
                '
                SimpleGeometry2Geojson = strReturnValue & _
                                         "[" & Point2Geojson(GeometryObject.Points(GeometryObject.Points.Count), NumDigitsAfterDecimal, IncludeZ) & "]]"
                '
            Case "CompositePolygonGeometry"
                '
                strReturnValue = "["
                ' The parts are converted recursively and joined with commas inside one extra pair
                ' of brackets, so their combined output is enclosed as one ring entry.
                For i = 1 To GeometryObject.Count - 1
                    strReturnValue = strReturnValue & _
                                     SimpleGeometry2Geojson(GeometryObject.Item(i), NumDigitsAfterDecimal, IncludeZ) & _
                                     ", "
                Next i
                '
                SimpleGeometry2Geojson = strReturnValue & _
                                         SimpleGeometry2Geojson(GeometryObject.Item(GeometryObject.Count), NumDigitsAfterDecimal, IncludeZ) & _
                                         "]"
                '
            Case "BoundaryGeometry"
                '
                'A BoundaryGeometry consists of 1 exterior shell and 0 to x holes, which are both polygons
                strReturnValue = SimpleGeometry2Geojson(GeometryObject.Exterior(), NumDigitsAfterDecimal, IncludeZ) & ", "
                '
                For i = 1 To GeometryObject.Holes.Count
                    ' Each hole is converted as its own ring and followed by a separator; together
                    ' with the exterior, written first, this forms the ring list that
                    ' Geometry2GeojsonObject wraps into polygon coordinates.
                    strReturnValue = strReturnValue & _
                                     SimpleGeometry2Geojson(GeometryObject.Holes.Item(i), NumDigitsAfterDecimal, IncludeZ) & _
                                     ", "
                Next i
                '
                ' The ", " after the last ring is dropped.
                SimpleGeometry2Geojson = Left(strReturnValue, Len(strReturnValue) - 2)
                '
            Case Else
                '
                SimpleGeometry2Geojson = ""
                '
        End Select
        '
    End Function
    '
    Private Function Point2Geojson(ByVal GMPoint As Intergraph.GeoMedia.PBasic.point, _
                                   ByVal NumDigitsAfterDecimal As Integer, _
                                   ByVal IncludeZ As Boolean) As String
        '
        Dim strFormat As String = IIf(NumDigitsAfterDecimal > 0, "0." & Left("000000000000000000000000000", NumDigitsAfterDecimal), "0")
        '
        If IncludeZ Then
            ' The format string is "0." followed by NumDigitsAfterDecimal zeros taken from a
            ' 27-zero string, so 3 gives "0.000", and zero or less gives "0", which rounds to
            ' whole numbers. With IncludeZ and two digits, the point (1, 2.3456, 7) gives 1.00,
            ' 2.35, 7.00. The invariant culture keeps the decimal separator a point, where a
            ' comma-decimal culture would split each number into extra array elements.
            Point2Geojson = GMPoint.X.ToString(strFormat, Globalization.CultureInfo.InvariantCulture) & ", " & GMPoint.Y.ToString(strFormat, Globalization.CultureInfo.InvariantCulture) & ", " & GMPoint.Z.ToString(strFormat, Globalization.CultureInfo.InvariantCulture)
        Else
            ' Without IncludeZ only X and Y are written, so any Z value is left out of the export.
            Point2Geojson = GMPoint.X.ToString(strFormat, Globalization.CultureInfo.InvariantCulture) & ", " & GMPoint.Y.ToString(strFormat, Globalization.CultureInfo.InvariantCulture)
        End If
        '
    End Function
    '
    Private Function GetGeometryCollectionType(ByVal GeometryCollObject As Intergraph.GeoMedia.PBasic.GeometryCollection) As GeometryType
        ''
        GetGeometryCollectionType = Nothing
        '
        Dim i As Integer
        '
        For i = 1 To GeometryCollObject.Count
            '
            Select Case GeometryCollObject.Item(i).Type
                ' Each member adds its kind's bit with Or, so repeated kinds change nothing, a mix
                ' sets several bits, and member types not listed add no bit. The result starts as
                ' Nothing, which for this enum is 0.
                Case "PointGeometry", "OrientedPointGeometry", "TextPointGeometry"
                    '
                    GetGeometryCollectionType = GetGeometryCollectionType Or GeometryType.Point
                    '
                Case "LineGeometry", "ArcGeometry", "PolylineGeometry", "CompositePolylineGeometry"
                    '
                    GetGeometryCollectionType = GetGeometryCollectionType Or GeometryType.LineString
                    '
                Case "RectangleGeometry", "PolygonGeometry", "CompositePolygonGeometry", "BoundaryGeometry"
                    '
                    GetGeometryCollectionType = GetGeometryCollectionType Or GeometryType.Polygon
                    '
            End Select
        Next i
        '
    End Function
    '
    Private Function RecordAttributes2GeojsonProperties(ByVal Recordset As Object) As String
        'Creates a supposedly syntactically correct GeoJSON list of attributes for a particular recordset, i.e. for a particular feature record
        Dim TempFld As Object
        Dim strValue As String
        Dim i As Integer
        '
        RecordAttributes2GeojsonProperties = ""
        '
        For i = 0 To (Recordset.GFields.Count - 1)
            'loop through the fields
            TempFld = Recordset.GFields(i)
            '
            Select Case TempFld.Type
                ' Fields are matched by numeric type code. Each handled case appends the quoted
                ' field name from InitializeProperty, then a value, a comma and a line break. A
                ' code that is not listed produces no property at all.
                Case 1 'dbBoolean 
                    RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                         InitializeProperty(TempFld.Name)
                    '
                    'Check the actual value

                    If IsDBNull(TempFld.Value) Then
                        'no value
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & "null," & vbCrLf
                        '
                    Else
                        ' Booleans become the lower-case JSON literals true and false rather than
                        ' VB's True and False text.
                        If TempFld.Value = True Then
                            RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & "true," & vbCrLf
                        Else
                            RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & "false," & vbCrLf
                        End If
                    End If
                    '
                Case 2 To 7 'dbByte - dbDouble
                    RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                         InitializeProperty(TempFld.Name)
                    '
                    'Check the actual value
                    '
                    If IsDBNull(TempFld.Value) Then
                        'no value
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & "null," & vbCrLf
                    Else
                        ' Numbers are written unquoted, with a decimal point whatever the culture.
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                             Convert.ToString(TempFld.Value, Globalization.CultureInfo.InvariantCulture) & "," & _
                                                             vbCrLf
                    End If
                    '
                Case 8 'date
                    ' Dates are written as quoted strings, since JSON has no date value type.
                    RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                         InitializeProperty(TempFld.Name)
                    '
                    'Check the actual value
                    '
                    If IsDBNull(TempFld.Value) Then
                        'no value
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & "null," & vbCrLf
                    Else
                        ' Only month, day and year are kept, so any time of day is lost; the
                        ' escaped slashes stay literal slashes even where the culture uses another
                        ' date separator.
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                             """" & Format(TempFld.Value, "MM\/dd\/yyyy") & """," & _
                                                             vbCrLf
                    End If
                Case 10, 12 'dbText, dbMemo
                    ' Text and memo values are escaped and then quoted, so the output stays a
                    ' single JSON string whatever characters the field holds.
                    RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                         InitializeProperty(TempFld.Name)
                    '
                    'Check the actual value
                    '
                    If IsDBNull(TempFld.Value) Then
                        'no value
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & "null," & vbCrLf
                    Else
                        'The text must be initialized to replace eventual double quotes to escaped ones
                        '
                        strValue = Replace(TempFld.Value, "\", "\\") 'replace also backslashes with a double backslash
                        strValue = Replace(strValue, """", "\""")
                        ' Control characters such as line breaks are written as \u escapes.
                        strValue = System.Text.RegularExpressions.Regex.Replace(strValue, "[\x00-\x1F]", Function(m) "\u" & AscW(m.Value).ToString("x4"))
                        '
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                             """" & strValue & """," & _
                                                             vbCrLf
                    End If
                Case 15 'dbGUID
                    RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                         InitializeProperty(TempFld.Name)
                    '
                    'Check the actual value
                    '
                    If IsDBNull(TempFld.Value) Then
                        'no value
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & "null," & vbCrLf
                    Else
                        ' GUID values are written as quoted strings in the text form CStr gives
                        ' them.
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & """" & CStr(TempFld.Value) & """," & vbCrLf
                    End If
                Case 11 'dbBinary
                    RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & _
                                                         InitializeProperty(TempFld.Name)
                    '
                    'Check the actual value
                    '
                    If IsDBNull(TempFld.Value) Then
                        'no value
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & "null," & vbCrLf
                    Else
                        ' Binary contents are not exported: a non-null binary field is written as
                        ' the fixed string <binary>, so the property still appears, and a null one
                        ' as null.
                        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties & """<binary>""," & vbCrLf
                    End If
                    '
                Case 32, 33 'Fields containing geometric data
                    '
                    'Ignore these fields, they are handled by the geometry attribute.
                    '
            End Select
        Next
        '
        'Cannot properly terminate the list here, cause it will sits inside the parent list, so that is handled upstream
        RecordAttributes2GeojsonProperties = RecordAttributes2GeojsonProperties.TrimEnd()
        ' TrimEnd removes the line break after the last property so that Left can cut its trailing
        ' comma; Record2GeojsonObject then places the result inside the properties braces.
        RecordAttributes2GeojsonProperties = Left(RecordAttributes2GeojsonProperties, Len(RecordAttributes2GeojsonProperties) - 1)
        '
    End Function
    ''' <summary>
    ''' Builds the start of one property: six spaces of indentation, the field name in quotes, and a
    ''' colon, with the value appended by the caller.
    ''' </summary>
    Private Function InitializeProperty(ByVal AttributeName As String) As String
        ''
        InitializeProperty = "      """ & AttributeName & """: "
        '
    End Function
    '
    Public Function GeojsonObject2Geometry(ByVal GeojsonString As String) As Object
        '
        Dim strGeojsonData As String = ""
        ' The type and the stripped coordinate text are fetched before the Try, so exceptions from
        ' this call reach the caller with their own messages, such as
        ' errmsgFeatureCollectionNotSupported, while errors inside the Try are replaced with one
        ' message.
        Dim strGeojsonType As String = CStr(GetGeojsonTypeAndCleanGeojsonData(GeojsonString, strGeojsonData))
        '
        Try
            Select Case strGeojsonType
                Case "point"
                    ' A point is created as an OrientedPointGeometry with only its origin set,
                    ' from text such as 1,2 or 1,2,3 split on commas.
                    Dim oPoint As New Intergraph.GeoMedia.PBasic.OrientedPointGeometry
                    oPoint.Origin = PointGeometryFromGeojsonCoords(Split(strGeojsonData, ","))
                    Return oPoint
                    '
                Case "linestring"
                    ' Line data arrives as [1,2],[3,4]; turning ],[ into a pipe and dropping the
                    ' remaining brackets gives 1,2|3,4, which splits into one coordinate string
                    ' per vertex.
                    strGeojsonData = Replace(strGeojsonData, "],[", "|")
                    strGeojsonData = Replace(strGeojsonData, "[", "")
                    strGeojsonData = Replace(strGeojsonData, "]", "")
                    Dim oPolyline As New Intergraph.GeoMedia.PBasic.PolylineGeometry
                    Dim strPoints() As String = Split(strGeojsonData, "|")
                    For i As Integer = 0 To strPoints.Length - 1
                        ' Vertices are added in the order they appear in the text, so the polyline
                        ' keeps the GeoJSON direction.
                        oPolyline.Points.Add(PointGeometryFromGeojsonCoords(Split(strPoints(i), ",")))
                    Next
                    Return oPolyline
                    '
                Case "polygon"
                    'Rings are separated by a pipe; a polygon with more than 1 ring becomes a BoundaryGeometry
                    strGeojsonData = Replace(strGeojsonData, "]],[[", "]]|[[")
                    ' With no pipe the text holds one ring such as [[0,0],[1,0],[1,1],[0,0]]. It
                    ' is flattened the same way as a line, to 0,0|1,0|1,1|0,0, and loaded into a
                    ' PolygonGeometry.
                    If InStr(strGeojsonData, "|") = 0 Then
                        strGeojsonData = Replace(strGeojsonData, "],[", "|")
                        strGeojsonData = Replace(strGeojsonData, "[", "")
                        strGeojsonData = Replace(strGeojsonData, "]", "")
                        Dim oPolygon As New Intergraph.GeoMedia.PBasic.PolygonGeometry
                        Dim strPoints() As String = Split(strGeojsonData, "|")
                        For i As Integer = 0 To strPoints.Length - 1
                            oPolygon.Points.Add(PointGeometryFromGeojsonCoords(Split(strPoints(i), ",")))
                        Next
                        Return oPolygon
                    Else
                        ' With several rings, each ring is wrapped back into a one-ring polygon
                        ' string and converted recursively, so it passes through the single-ring
                        ' branch above. The first ring becomes the exterior, and the loop over the
                        ' rest starts at index 1 to add them as holes.
                        Dim oBoundary As New Intergraph.GeoMedia.PBasic.BoundaryGeometry
                        Dim strRings() As String = Split(strGeojsonData, "|")
                        'The first ring is the exterior shell, the others are holes
                        oBoundary.Exterior = GeojsonObject2Geometry("{""type"":""polygon"",""coordinates"":[" & strRings(0) & "]}")
                        For i As Integer = 1 To strRings.Length - 1
                            oBoundary.Holes.Add(GeojsonObject2Geometry("{""type"":""polygon"",""coordinates"":[" & strRings(i) & "]}"))
                        Next
                        Return oBoundary
                    End If
                    '
                Case "multipoint"
                    ' Points are separated by turning ],[ into ]|[, which keeps each point's
                    ' brackets; [1,2],[3,4] gives [1,2] and [3,4], each wrapped as a point object
                    ' and converted recursively into the collection.
                    strGeojsonData = Replace(strGeojsonData, "],[", "]|[")
                    Dim oGC As New Intergraph.GeoMedia.PBasic.GeometryCollection
                    Dim strParts() As String = Split(strGeojsonData, "|")
                    For i As Integer = 0 To strParts.Length - 1
                        oGC.Add(GeojsonObject2Geometry("{""type"":""point"",""coordinates"":" & strParts(i) & "}"))
                    Next
                    Return oGC
                    '
                Case "multilinestring"
                    ' Lines are separated where one line closes with ]] and the next opens with
                    ' [[, so each part keeps its own [[...]] coordinates for the linestring
                    ' branch.
                    strGeojsonData = Replace(strGeojsonData, "]],[[", "]]|[[")
                    Dim oGC As New Intergraph.GeoMedia.PBasic.GeometryCollection
                    Dim strParts() As String = Split(strGeojsonData, "|")
                    For i As Integer = 0 To strParts.Length - 1
                        oGC.Add(GeojsonObject2Geometry("{""type"":""linestring"",""coordinates"":" & strParts(i) & "}"))
                    Next
                    Return oGC
                    '
                Case "multipolygon"
                    ' Polygons are separated where three brackets close and three open, which a
                    ' ring boundary inside one polygon does not produce; each part is a full
                    ' polygon coordinate array and may itself hold several rings.
                    strGeojsonData = Replace(strGeojsonData, "]]],[[[", "]]]|[[[")
                    Dim oGC As New Intergraph.GeoMedia.PBasic.GeometryCollection
                    Dim strParts() As String = Split(strGeojsonData, "|")
                    For i As Integer = 0 To strParts.Length - 1
                        oGC.Add(GeojsonObject2Geometry("{""type"":""polygon"",""coordinates"":" & strParts(i) & "}"))
                    Next
                    Return oGC
                    '
                Case "geometrycollection"
                    ' Member objects are separated at },{ and each part is a complete geometry
                    ' object, converted through the full recursive path including type detection.
                    strGeojsonData = Replace(strGeojsonData, "},{", "}|{")
                    Dim oGC As New Intergraph.GeoMedia.PBasic.GeometryCollection
                    Dim strParts() As String = Split(strGeojsonData, "|")
                    For i As Integer = 0 To strParts.Length - 1
                        oGC.Add(GeojsonObject2Geometry(strParts(i)))
                    Next
                    Return oGC
                    '
                Case Else
                    MsgBox(strGeojsonData)
            End Select
        Catch ex As Exception
            ' Any failure inside the Try is reported with the single invalid-syntax message. This
            ' covers a number Double.Parse rejects, a missing Y value and errors raised by the
            ' recursive calls.
            Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNonvalidGeojsonSyntax)
        End Try
        '
        Return Nothing
        '
    End Function
    '
    Private Function GetGeojsonTypeAndCleanGeojsonData(ByVal GeojsonString As String, ByRef outGeojsonData As String) As Object
        'Returns the GeoJSON geometry type and leaves only the coordinates (or the geometries) in outGeojsonData
        outGeojsonData = GeojsonString.Trim().ToLower()
        ' Spaces, tabs, CR+LF pairs and lone line feeds are removed so that the fixed offsets and
        ' the "],[" style patterns used later match whatever the formatting. The text is lower-cased
        ' above, which is why every type name is compared in lower case.
        outGeojsonData = Replace(outGeojsonData, " ", "")
        outGeojsonData = Replace(outGeojsonData, vbTab, "")
        outGeojsonData = Replace(outGeojsonData, vbCrLf, "")
        outGeojsonData = Replace(outGeojsonData, vbLf, "")
        '
        'remove the bounding boxes
        Dim intBboxPos As Integer = 0
        Dim intTypePos As Integer
        Do
            ' Each "bbox" member is cut out from its key to the first ] after it, which closes the
            ' flat bbox array, and the search resumes one character past the cut, so bbox members
            ' in nested objects are removed too.
            intBboxPos = InStr(intBboxPos + 1, outGeojsonData, """bbox""")
            If intBboxPos <> 0 Then
                Dim intBboxEnd As Integer = InStr(intBboxPos + 1, outGeojsonData, "]")
                ' Left keeps the text before the key and Right keeps everything after the bracket,
                ' so {"bbox":[0,0,1,1],"type":...} becomes {,"type":...}.
                outGeojsonData = Left(outGeojsonData, intBboxPos - 1) & Right(outGeojsonData, outGeojsonData.Length - intBboxEnd)
            End If
        Loop While intBboxPos <> 0
        '
        outGeojsonData = Replace(outGeojsonData, "{,", "{")
        ' Commas left behind by a removed member are tidied: {, and ,, and ,} collapse, turning
        ' the example above into {"type":...}.
        outGeojsonData = Replace(outGeojsonData, ",,", ",")
        outGeojsonData = Replace(outGeojsonData, ",}", "}")
        '
        intTypePos = 0
        Do
            ' The search steps from one "type" key to the next. A type name that no case below
            ' matches, such as feature, keeps the loop running, so for a Feature wrapper the type
            ' of its geometry is used.
            intTypePos = InStr(intTypePos + 1, outGeojsonData, """type""")
            If intTypePos <> 0 Then
                Dim intCommaPos As Integer = InStr(intTypePos, outGeojsonData, ",")
                If intCommaPos <> 0 Then
                    ' The type name begins 8 characters after the opening quote of "type", past
                    ' the colon and the value's quote, and stops before the quote that precedes
                    ' the comma. In {"type":"point",... the key is at 2 and the comma at 16, so
                    ' the length is 16-2-9 = 5, which yields point.
                    Dim strType As String = Mid(outGeojsonData, intTypePos + 8, intCommaPos - intTypePos - 9)
                    Dim intStartPos, intEndPos, intGeometriesPos, intGeometriesEnd, intSubCollectionPos As Integer
                    Select Case strType
                        Case "point", "linestring", "polygon", "multipoint", "multilinestring", "multipolygon"
                            ' The coordinates run from the first [ after the type to the first }
                            ' after that, dropping the outer [ and the ] just before the }, so
                            ' "coordinates":[[1,2],[3,4]]} leaves [1,2],[3,4]. This expects the
                            ' coordinates to be the last member before the closing brace.
                            intStartPos = InStr(intCommaPos, outGeojsonData, "[")
                            If intStartPos <> 0 Then
                                intEndPos = InStr(intStartPos + 1, outGeojsonData, "}")
                                If intEndPos <> 0 Then
                                    outGeojsonData = Mid(outGeojsonData, intStartPos + 1, intEndPos - intStartPos - 2)
                                Else
                                    ' Each error path clears outGeojsonData before throwing, so
                                    ' the ByRef argument never carries partly cleaned text back to
                                    ' the caller.
                                    outGeojsonData = ""
                                    Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNonvalidGeojsonSyntax)
                                End If
                            Else
                                outGeojsonData = ""
                                Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNonvalidGeojsonSyntax)
                            End If
                            Return strType
                            '
                        Case "geometrycollection"
                            ' The member list starts 14 characters after the opening quote of
                            ' "geometries", just past its [, and runs to the first }] found,
                            ' keeping that } so the last member remains a complete object.
                            intGeometriesPos = InStr(intCommaPos + 1, outGeojsonData, """geometries""")
                            If intGeometriesPos <> 0 Then
                                intSubCollectionPos = InStr(intGeometriesPos + 1, outGeojsonData, """geometrycollection""")
                                intGeometriesEnd = InStr(intSubCollectionPos + 1, outGeojsonData, "}]")
                                ' With no "geometrycollection" after the geometries key, the
                                ' search for }] starts at the beginning of the text. One found
                                ' with a }] after it counts as a nested collection and is rejected
                                ' with errmsgGCInGCNotSupported.
                                If intSubCollectionPos = 0 Or intSubCollectionPos > intGeometriesEnd Then
                                    If intGeometriesEnd <> 0 Then
                                        outGeojsonData = Mid(outGeojsonData, intGeometriesPos + 14, intGeometriesEnd - intGeometriesPos - 13)
                                    Else
                                        outGeojsonData = ""
                                        Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNonvalidGeojsonSyntax)
                                    End If
                                Else
                                    If intGeometriesEnd = 0 Then
                                        outGeojsonData = ""
                                        Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNonvalidGeojsonSyntax)
                                    Else
                                        'A GeometryCollection inside a GeometryCollection
                                        outGeojsonData = ""
                                        Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgGCInGCNotSupported)
                                    End If
                                End If
                            Else
                                outGeojsonData = ""
                                Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNonvalidGeojsonSyntax)
                            End If
                            Return strType
                            '
                        Case "featurecollection"
                            ' A FeatureCollection is refused outright rather than searched for a
                            ' geometry.
                            outGeojsonData = ""
                            Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgFeatureCollectionNotSupported)
                    End Select
                Else
                    ' A "type" key with no comma anywhere after it cannot mark the end of a type
                    ' name, so the text is treated as invalid.
                    outGeojsonData = ""
                    Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNonvalidGeojsonSyntax)
                End If
            Else
                ' Running out of "type" keys without a usable one, including after skipping a
                ' wrapper type, is reported as invalid syntax.
                outGeojsonData = ""
                Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNonvalidGeojsonSyntax)
            End If
        Loop While intTypePos <> 0
        '
        If intTypePos = 0 Then
            outGeojsonData = ""
            Throw New System.Exception(My.Resources.GM2GeoJSON2GM.errmsgNoGeometryFound)
        End If
        '
        Return ""
        '
    End Function
    '
    Private Function PointGeometryFromGeojsonCoords(ByVal PointCoords() As String) As Intergraph.GeoMedia.PBasic.point
        '
        Dim oPoint As New Intergraph.GeoMedia.PBasic.point
        ' Coordinates are parsed with the invariant culture, so 1.5 is read the same whatever the
        ' local decimal separator. Fewer than two entries cause an index error, which
        ' GeojsonObject2Geometry reports as invalid syntax.
        oPoint.X = Double.Parse(PointCoords(0), Globalization.CultureInfo.InvariantCulture)
        oPoint.Y = Double.Parse(PointCoords(1), Globalization.CultureInfo.InvariantCulture)
        ' A third value becomes Z, otherwise Z is not set; entries after the third are ignored.
        If PointCoords.Length > 2 Then
            oPoint.Z = Double.Parse(PointCoords(2), Globalization.CultureInfo.InvariantCulture)
        End If
        Return oPoint
        '
    End Function
End Module
