Imports System.Text.RegularExpressions
Imports Intergraph.GeoMedia.GeoMedia
Imports Intergraph.GeoMedia.PBasic
Imports Intergraph.GeoMedia.PClient
Imports Xunit

''' <summary>
''' Drives ObleRa's public module as the export dialog does, with geometries and recordsets of
''' the host stand-in.
''' </summary>
Public Class GM2GeoJSON2GMTests

    ''' <summary>
    ''' xUnit creates a fresh instance of the class for every Fact, so this culture is set on the
    ''' running thread before each test.
    ''' </summary>
    Public Sub New()
        ' A decimal comma culture, so that numbers are shown to be written and read with a dot.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    ''' <summary>
    ''' Z defaults to 0, so a point built from two arguments is flat.
    ''' </summary>
    Private Shared Function PointAt(ByVal X As Double, ByVal Y As Double, Optional ByVal Z As Double = 0) As OrientedPointGeometry
        Return New OrientedPointGeometry With {.Origin = New Point With {.X = X, .Y = Y, .Z = Z}}
    End Function

    ''' <summary>
    ''' Reads XY as consecutive X,Y pairs, e.g. {0, 0, 3, 4} adds (0,0) then (3,4); Z stays 0, and
    ''' an odd-length array fails at XY(i + 1). Returns the same collection it filled.
    ''' </summary>
    Private Shared Function AddPoints(ByVal Points As Collection, ByVal XY() As Double) As Collection
        For i As Integer = 0 To XY.Length - 1 Step 2
            Points.Add(New Point With {.X = XY(i), .Y = XY(i + 1)})
        Next
        Return Points
    End Function

    ''' <summary>
    ''' Line(0, 0, 3, 4) is written as [[0,0],[3,4]].
    ''' </summary>
    Private Shared Function Line(ByVal ParamArray XY() As Double) As PolylineGeometry
        Dim geometry As New PolylineGeometry
        AddPoints(geometry.Points, XY)
        Return geometry
    End Function

    ''' <summary>
    ''' The ring is not closed here: callers repeat the first pair at the end, as Ring(0, 0, 1, 0,
    ''' 0, 0) does.
    ''' </summary>
    Private Shared Function Ring(ByVal ParamArray XY() As Double) As PolygonGeometry
        Dim geometry As New PolygonGeometry
        AddPoints(geometry.Points, XY)
        Return geometry
    End Function

    ''' <summary>
    ''' Members keep their argument order and may mix geometry types; they are read back by 1-based
    ''' index.
    ''' </summary>
    Private Shared Function Collect(ByVal ParamArray Members() As Object) As GeometryCollection
        Dim geometry As New GeometryCollection
        For Each member As Object In Members
            geometry.Add(member)
        Next
        Return geometry
    End Function

    ''' <summary>
    ''' The module's writers take the stored byte form that records hold, so each geometry passes
    ''' through GeometryToStorage first.
    ''' </summary>
    Private Shared Function Blob(ByVal Geometry As Object) As Object
        Dim stored As Object = Nothing
        Call New GeometryStorageService().GeometryToStorage(Geometry, stored)
        Return stored
    End Function

    ''' <summary>
    ''' Strips every whitespace character, so expected texts need not match the writer's layout; it
    ''' also strips spaces inside string values, which is why the expected texts hold none.
    ''' </summary>
    Private Shared Function Compact(ByVal Json As String) As String
        Return Regex.Replace(Json, "\s", "")
    End Function

    ''' <summary>
    ''' Looks the text up under the current UI culture in the resources embedded with GM2GeoJSON2GM,
    ''' so the error tests compare with whatever those resources hold rather than a fixed wording.
    ''' </summary>
    Private Shared Function Message(ByVal Name As String) As String
        Return New Resources.ResourceManager("ObleRa.GM2GeoJSON2GM", GetType(GM2GeoJSON2GM).Assembly).GetString(Name)
    End Function

    ''' <summary>
    ''' Field 2 (type 33) holds the geometry blob; record 1 is the point (1,2), record 2 the line
    ''' from (0,0) to (3,4).
    ''' </summary>
    Private Shared Function FeatureClass() As Recordset
        Dim rs As New Recordset
        rs.AddField("ID", 4)
        rs.AddField("Name", 10)
        rs.AddField("Geometry", 33)
        rs.AddRecord(1, "first", Blob(PointAt(1, 2)))
        rs.AddRecord(2, "second", Blob(Line(0, 0, 3, 4)))
        Return rs
    End Function

    <Fact>
    Public Sub Geometry_IsRoundedToTheDigitsAndTakesZOnRequest()
        Dim stored As Object = Blob(PointAt(1.23456, 2.5, 7))
        ' With no digits argument the output has three decimals, kept even when zero: 1.23456
        ' gives 1.235 and 2.5 gives 2.500, with a dot despite the German culture; the stored Z of
        ' 7 is dropped.
        Assert.Equal("{""type"":""Point"",""coordinates"":[1.235,2.500]}", Compact(GM2GeoJSON2GM.Geometry2GeojsonObject(stored)))
        ' One digit with Z requested: 1.23456 gives 1.2, and Z appears as 7.0.
        Assert.Equal("{""type"":""Point"",""coordinates"":[1.2,2.5,7.0]}", Compact(GM2GeoJSON2GM.Geometry2GeojsonObject(stored, 1, True)))
        ' Zero digits gives integers with no decimal point; a BoundaryGeometry with only an
        ' exterior becomes a Polygon with one ring.
        Assert.Equal("{""type"":""Polygon"",""coordinates"":[[[0,0],[1,0],[0,0]]]}",
                     Compact(GM2GeoJSON2GM.Geometry2GeojsonObject(Blob(New BoundaryGeometry With {.Exterior = Ring(0, 0, 1, 0, 0, 0)}), 0)))
    End Sub

    <Fact>
    Public Sub Record_AtBookmark_IsFeatureWithItsProperties()
        Dim rs As Recordset = FeatureClass()
        rs.MoveFirst()
        rs.MoveNext()
        ' The bookmark is taken on the second record; moving back to the first before the call
        ' shows that the function goes to the bookmark rather than reading the current record.
        Dim second As Object = rs.Bookmark
        rs.MoveFirst()
        ' The geometry field is left out of the properties; the numeric ID stays unquoted and Name
        ' is quoted.
        Assert.Equal("{""type"":""Feature"",""geometry"":{""type"":""LineString"",""coordinates"":[[0,0],[3,4]]},""properties"":{""ID"":2,""Name"":""second""}}",
                     Compact(GM2GeoJSON2GM.Record2GeojsonObject(rs, second, "Geometry", 0)))
    End Sub

    <Fact>
    Public Sub Recordset_IsFeatureCollectionOfEveryRecord()
        ' One feature per record, in record order.
        Assert.Equal("{""type"":""FeatureCollection"",""features"":[" &
                     "{""type"":""Feature"",""geometry"":{""type"":""Point"",""coordinates"":[1,2]},""properties"":{""ID"":1,""Name"":""first""}}," &
                     "{""type"":""Feature"",""geometry"":{""type"":""LineString"",""coordinates"":[[0,0],[3,4]]},""properties"":{""ID"":2,""Name"":""second""}}]}",
                     Compact(GM2GeoJSON2GM.Recordset2GeojsonObject(FeatureClass(), "Geometry", 0)))
    End Sub

    <Fact>
    Public Sub GeojsonText_BecomesGeometry_PolygonWithHoleAsBoundary_FeatureThroughItsGeometry()
        ' Two rings: the first becomes the Exterior and the second a hole of a BoundaryGeometry.
        Dim boundary = Assert.IsType(Of BoundaryGeometry)(GM2GeoJSON2GM.GeojsonObject2Geometry(
            "{ ""type"": ""Polygon"", ""coordinates"": [ [[0,0],[10,0],[10,10],[0,0]], [[2,2],[3,2],[3,3],[2,2]] ] }"))
        ' Four points: the ring's closing point is kept.
        Assert.Equal(4, Assert.IsType(Of PolygonGeometry)(boundary.Exterior).Points.Count)
        Assert.Equal(1, boundary.Holes.Count)
        ' Holes and Points are 1-based: Holes(1) is the only hole and Points(3) its third vertex
        ' (3,3), so Y is 3.
        Assert.Equal(3.0, Assert.IsType(Of PolygonGeometry)(boundary.Holes(1)).Points(3).Y)

        ' A Feature yields just its geometry; its properties are dropped and a third coordinate is
        ' read as Z.
        Dim point = Assert.IsType(Of OrientedPointGeometry)(GM2GeoJSON2GM.GeojsonObject2Geometry(
            "{""type"":""Feature"",""geometry"":{""type"":""Point"",""coordinates"":[5,6.5,7]},""properties"":{""Name"":""x""}}"))
        Assert.Equal({5.0, 6.5, 7.0}, {point.Origin.X, point.Origin.Y, point.Origin.Z})

        ' Text spread over lines with LF breaks and indentation parses like compact text;
        ' Points(2) is the second vertex (3,4).
        Dim line = Assert.IsType(Of PolylineGeometry)(GM2GeoJSON2GM.GeojsonObject2Geometry(
            "{" & vbLf & "  ""type"": ""LineString""," & vbLf & "  ""coordinates"": [" & vbLf & "    [1, 2]," & vbLf & "    [3, 4]" & vbLf & "  ]" & vbLf & "}"))
        Assert.Equal({3.0, 4.0}, {line.Points(2).X, line.Points(2).Y})
    End Sub

    <Fact>
    Public Sub Collections_AreWrittenAsMultiTypesOrMixed_AndReadBack()
        ' Each case holds the collection, its expected text after Compact, and the distinct member
        ' type names expected on reading back. Points, lines and rings alone become MultiPoint,
        ' MultiLineString and MultiPolygon; mixed members become a GeometryCollection with a
        ' geometries array.
        Dim cases = {
            ({Collect(PointAt(1, 2), PointAt(3, 4)), "{""type"":""MultiPoint"",""coordinates"":[[1,2],[3,4]]}", "OrientedPointGeometry"}),
            ({Collect(Line(0, 0, 1, 1), Line(2, 2, 3, 3)), "{""type"":""MultiLineString"",""coordinates"":[[[0,0],[1,1]],[[2,2],[3,3]]]}", "PolylineGeometry"}),
            ({Collect(Ring(0, 0, 1, 0, 0, 0), Ring(5, 5, 6, 5, 5, 5)), "{""type"":""MultiPolygon"",""coordinates"":[[[[0,0],[1,0],[0,0]]],[[[5,5],[6,5],[5,5]]]]}", "PolygonGeometry"}),
            ({Collect(PointAt(1, 2), Line(0, 0, 1, 1)), "{""type"":""GeometryCollection"",""geometries"":[{""type"":""Point"",""coordinates"":[1,2]},{""type"":""LineString"",""coordinates"":[[0,0],[1,1]]}]}", "OrientedPointGeometry PolylineGeometry"})}
        For Each c As Object() In cases
            Dim json As String = GM2GeoJSON2GM.Geometry2GeojsonObject(Blob(c(0)), 0)
            Assert.Equal(c(1), Compact(json))
            ' Every form reads back as a GeometryCollection; MultiPolygon members come back as
            ' PolygonGeometry, not BoundaryGeometry, since each has a single ring.
            Dim back = Assert.IsType(Of GeometryCollection)(GM2GeoJSON2GM.GeojsonObject2Geometry(json))
            Dim types As New List(Of String)
            For i As Integer = 1 To back.Count
                types.Add(back(i).Type)
            Next
            ' Distinct keeps first-seen order, so the mixed case gives "OrientedPointGeometry
            ' PolylineGeometry".
            Assert.Equal(c(2), String.Join(" ", types.Distinct()))
            Assert.Equal(2, back.Count)
        Next
    End Sub

    <Fact>
    Public Sub Properties_TakeEachFieldTypeAndNull_AndEscapeText()
        Dim rs As New Recordset
        ' One field per type code; f32 is named as the geometry field below, so it never appears
        ' among the properties.
        Dim types() As Integer = {1, 3, 7, 8, 10, 11, 12, 15, 32}
        For Each fieldType As Integer In types
            rs.AddField("f" & fieldType, fieldType)
        Next
        ' The text value holds a backslash and a quote and the memo a CR LF, to check escaping;
        ' the second record is all DBNull apart from its geometry.
        rs.AddRecord(True, 5S, 2.5, #3/1/2024#, "a\b""c", New Byte() {1}, "memo" & vbCrLf & "line", "{0A1B}", Blob(PointAt(0, 0)))
        rs.AddRecord(DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, Blob(PointAt(0, 0)))
        Assert.EndsWith("""properties"":{""f1"":true,""f3"":5,""f7"":2.5,""f8"":""03/01/2024"",""f10"":""a\\b\""c"",""f11"":""<binary>"",""f12"":""memo\u000d\u000aline"",""f15"":""{0A1B}""}}",
                        Compact(GM2GeoJSON2GM.Record2GeojsonObject(rs, 0, "f32")))
        ' Each DBNull is written as JSON null rather than left out.
        Assert.EndsWith("""properties"":{""f1"":null,""f3"":null,""f7"":null,""f8"":null,""f10"":null,""f11"":null,""f12"":null,""f15"":null}}",
                        Compact(GM2GeoJSON2GM.Record2GeojsonObject(rs, 1, "f32")))
    End Sub

    <Fact>
    Public Sub Import_RemovesBoundingBoxes()
        ' bbox members on both the Feature and its geometry are ignored; only the coordinates set
        ' the point.
        Dim point = Assert.IsType(Of OrientedPointGeometry)(GM2GeoJSON2GM.GeojsonObject2Geometry(
            "{""type"":""Feature"",""bbox"":[0,0,9,9],""geometry"":{""type"":""Point"",""bbox"":[0,0,9,9],""coordinates"":[1,2]}}"))
        Assert.Equal({1.0, 2.0}, {point.Origin.X, point.Origin.Y})
        ' A bbox after the coordinates adds no points: the line keeps its two vertices.
        Dim line = Assert.IsType(Of PolylineGeometry)(GM2GeoJSON2GM.GeojsonObject2Geometry(
            "{""type"":""LineString"",""coordinates"":[[1,2],[3,4]],""bbox"":[1,2,3,4]}"))
        Assert.Equal(2, line.Points.Count)
    End Sub

    <Fact>
    Public Sub Errors_RaiseTheirMessages()
        Dim empty As New Recordset
        empty.AddField("Geometry", 33)
        ' An empty recordset raises errmsgEmptyRecordset instead of giving an empty
        ' FeatureCollection; ThrowsAny accepts any exception type, so only the message is checked.
        Assert.Equal(Message("errmsgEmptyRecordset"),
                     Assert.ThrowsAny(Of Exception)(Function() GM2GeoJSON2GM.Recordset2GeojsonObject(empty, "Geometry")).Message)
        ' Import rejects a FeatureCollection even with no features, a GeometryCollection nested in
        ' another, a non-numeric coordinate and an object without a type; the last two share the
        ' syntax message.
        Dim texts = {
            ({"{""type"":""FeatureCollection"",""features"":[]}", "errmsgFeatureCollectionNotSupported"}),
            ({"{""type"":""GeometryCollection"",""geometries"":[{""type"":""GeometryCollection"",""geometries"":[{""type"":""Point"",""coordinates"":[1,2]}]}]}", "errmsgGCInGCNotSupported"}),
            ({"{""type"":""Point"",""coordinates"":[1,x]}", "errmsgNonvalidGeojsonSyntax"}),
            ({"{""coordinates"":[1,2]}", "errmsgNonvalidGeojsonSyntax"})}
        For Each t As String() In texts
            Assert.Equal(Message(t(1)), Assert.ThrowsAny(Of Exception)(Function() GM2GeoJSON2GM.GeojsonObject2Geometry(t(0))).Message)
        Next
    End Sub

End Class
