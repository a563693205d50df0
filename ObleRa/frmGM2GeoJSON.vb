''' <summary>
''' Exports data from the application's active map window to a GeoJSON text file: either the
''' recordset of the one selected legend entry, or the single selected map feature as a full record
''' or as its bare geometry. The start handler reads the digit count, finds the source object, gets
''' a writer from OpenExportFile, and writes the text returned by the GM2GeoJSON2GM conversion
''' functions in one call. FoundSelectedLegendEntry walks the legend tree recursively and reports
''' its result through a ByRef argument. objGMApp's wait cursor is switched on and off around the
''' slow steps. The form closes after every export attempt for which a file was chosen.
''' </summary>
Friend Class frmGM2GeoJSON
    Inherits System.Windows.Forms.Form

    Private Sub btnStartExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartExport.Click
        ' The Validating handler keeps this text a whole number from 0 to 16; CInt here would
        ' throw on text that is not numeric.
        Dim intNumDigitsAfterDecimal As Integer = CInt(txtNumDigitsAfterDecimal.Text)
        Dim fStreamOut As System.IO.StreamWriter
        Dim outSelLegEntry As Object
        Dim rs As Object
        If rdSelectedLegentry.Checked = True Then
            'do legend entry export
            outSelLegEntry = Nothing
            rs = Nothing
            Try
                ' A True result with outSelLegEntry left as Nothing means two or more entries are
                ' selected, so the inner check tells "exactly one" apart from "too many".
                If FoundSelectedLegendEntry(objGMApp.ActiveWindow.Mapview.Legend.LegendEntries, outSelLegEntry) Then
                    If Not IsNothing(outSelLegEntry) Then
                        ' OpenExportFile returns Nothing when the user cancels the dialog; nothing
                        ' is exported then and the form stays open.
                        fStreamOut = OpenExportFile()
                        If Not IsNothing(fStreamOut) Then
                            objGMApp.BeginWaitCursor()
                            Try
                                With outSelLegEntry
                                    ' These four entry types expose their data as Recordset, and
                                    ' all other types give InputRecordset;
                                    ' FoundSelectedLegendEntry treats the same four types as
                                    ' leaves.
                                    If .Type = "RecordLegendEntry" Or .Type = "RasterLegendEntry" Or .Type = "RangeLegendEntry" Or .Type = "UniqueValueLegendEntry" Then
                                        rs = .Recordset
                                    Else
                                        rs = .InputRecordset
                                    End If
                                End With
                                ' The geometry field name is available here because
                                ' FoundSelectedLegendEntry already called LoadData on the entry
                                ' and its first display entry.
                                fStreamOut.Write(GM2GeoJSON2GM.Recordset2GeojsonObject(rs, outSelLegEntry.GeometryFieldName, intNumDigitsAfterDecimal, chkIncludeZCoord.Checked))
                                fStreamOut.Close()
                                ' Clearing the reference after Close stops the Finally block from
                                ' closing the writer a second time; if the write throws, the
                                ' writer is still set and Finally closes it.
                                fStreamOut = Nothing
                                objGMApp.EndWaitCursor()
                                MsgBox(My.Resources.frmGM2GeoJSONStrings.msgExportSuccessful, MsgBoxStyle.Information, My.Resources.frmGM2GeoJSONStrings.tleExportSuccessful)
                            Catch ex As Exception
                                objGMApp.EndWaitCursor()
                                MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
                            Finally
                                If Not IsNothing(fStreamOut) Then fStreamOut.Close()
                                ' The form closes whether the export succeeded or failed, once a
                                ' file had been chosen.
                                Me.Close()
                            End Try
                        End If
                    Else
                        objGMApp.EndWaitCursor()
                        MsgBox(My.Resources.frmGM2GeoJSONStrings.msgSelectLegentryError, MsgBoxStyle.Critical, My.Resources.frmGM2GeoJSONStrings.tleSelectLegentryError)
                    End If
                Else
                    objGMApp.EndWaitCursor()
                    MsgBox(My.Resources.frmGM2GeoJSONStrings.msgSelectLegentryError, MsgBoxStyle.Critical, My.Resources.frmGM2GeoJSONStrings.tleSelectLegentryError)
                End If
                rs = Nothing
                outSelLegEntry = Nothing
            Catch ex As Exception
                objGMApp.EndWaitCursor()
                ' FoundSelectedLegendEntry rethrows load failures with msgDataLoadError as the
                ' message, so comparing message text picks out that case for its own dialog title.
                If ex.Message = My.Resources.frmGM2GeoJSONStrings.msgDataLoadError Then
                    MsgBox(My.Resources.frmGM2GeoJSONStrings.msgDataLoadError, MsgBoxStyle.Critical, My.Resources.frmGM2GeoJSONStrings.tleDataLoadError)
                Else
                    MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
                End If
            End Try
            rs = Nothing
            outSelLegEntry = Nothing
        ElseIf rdSelectedFeature.Checked Or rdSelectedGeometry.Checked Then
            'do selected feature or geometry export
            Dim mapViewSelFeats As Object = objGMApp.ActiveWindow.MapView.MapViewSelectedObjects
            objGMApp.BeginWaitCursor()
            ' Exactly one selected object is required, so the For Each below runs once.
            If mapViewSelFeats.Count = 1 Then
                For Each objSelFeature As Object In mapViewSelFeats
                    Dim rs1 As Object = objSelFeature.Recordset
                    Dim strGeomFieldName As String = objSelFeature.GeometryFieldName
                    Dim strSelectionType As String = objSelFeature.Type
                    ' A GeometryObject selection points at one record through its Bookmark, while
                    ' a RecordsetObject selection carries a recordset that must hold exactly one
                    ' record.
                    If strSelectionType = "GeometryObject" Then
                        objGMApp.EndWaitCursor()
                        fStreamOut = OpenExportFile()
                        If Not IsNothing(fStreamOut) Then
                            objGMApp.BeginWaitCursor()
                            Try
                                If rdSelectedFeature.Checked = True Then
                                    fStreamOut.Write(GM2GeoJSON2GM.Record2GeojsonObject(rs1, objSelFeature.Bookmark, strGeomFieldName, intNumDigitsAfterDecimal, chkIncludeZCoord.Checked))
                                Else
                                    ' Moving the recordset to the selection's bookmark makes
                                    ' GFields read the selected record's geometry rather than
                                    ' whatever record was current.
                                    rs1.Bookmark = objSelFeature.Bookmark
                                    fStreamOut.Write(GM2GeoJSON2GM.Geometry2GeojsonObject(rs1.GFields(strGeomFieldName).Value, intNumDigitsAfterDecimal, chkIncludeZCoord.Checked))
                                End If
                                fStreamOut.Close()
                                fStreamOut = Nothing
                                objGMApp.EndWaitCursor()
                                MsgBox(My.Resources.frmGM2GeoJSONStrings.msgExportSuccessful, MsgBoxStyle.Information, My.Resources.frmGM2GeoJSONStrings.tleExportSuccessful)
                            Catch ex As Exception
                                objGMApp.EndWaitCursor()
                                MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
                            Finally
                                If Not IsNothing(fStreamOut) Then fStreamOut.Close()
                                Me.Close()
                            End Try
                        End If
                    ElseIf strSelectionType = "RecordsetObject" Then
                        objGMApp.BeginWaitCursor()
                        ' Going to the last record and back to the first happens before
                        ' RecordCount is read, and it leaves the first record current, which the
                        ' export below reads through rs1.Bookmark and GFields.
                        rs1.MoveLast()
                        rs1.MoveFirst()
                        If rs1.RecordCount = 1 Then
                            objGMApp.EndWaitCursor()
                            fStreamOut = OpenExportFile()
                            If Not IsNothing(fStreamOut) Then
                                objGMApp.BeginWaitCursor()
                                Try
                                    If rdSelectedFeature.Checked = True Then
                                        fStreamOut.Write(GM2GeoJSON2GM.Record2GeojsonObject(rs1, rs1.Bookmark, strGeomFieldName, intNumDigitsAfterDecimal, chkIncludeZCoord.Checked))
                                    Else
                                        fStreamOut.Write(GM2GeoJSON2GM.Geometry2GeojsonObject(rs1.GFields(strGeomFieldName).Value, intNumDigitsAfterDecimal, chkIncludeZCoord.Checked))
                                    End If
                                    fStreamOut.Close()
                                    fStreamOut = Nothing
                                    objGMApp.EndWaitCursor()
                                    MsgBox(My.Resources.frmGM2GeoJSONStrings.msgExportSuccessful, MsgBoxStyle.Information, My.Resources.frmGM2GeoJSONStrings.tleExportSuccessful)
                                Catch ex As Exception
                                    objGMApp.EndWaitCursor()
                                    MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
                                Finally
                                    If Not IsNothing(fStreamOut) Then fStreamOut.Close()
                                    Me.Close()
                                End Try
                            End If
                        Else
                            objGMApp.EndWaitCursor()
                            MsgBox(My.Resources.frmGM2GeoJSONStrings.msgSelectFeatureError, MsgBoxStyle.Critical, My.Resources.frmGM2GeoJSONStrings.tleSelectFeatureError)
                        End If
                    Else
                        objGMApp.EndWaitCursor()
                        ' Any other selection type is rejected with a warning rather than an
                        ' error.
                        MsgBox(My.Resources.frmGM2GeoJSONStrings.msgSelectiontypeError, MsgBoxStyle.Exclamation, My.Resources.frmGM2GeoJSONStrings.tleSelectionTypeError)
                    End If
                    rs1 = Nothing
                Next
            Else
                objGMApp.EndWaitCursor()
                MsgBox(My.Resources.frmGM2GeoJSONStrings.msgSelectFeatureError, MsgBoxStyle.Critical, My.Resources.frmGM2GeoJSONStrings.tleSelectFeatureError)
            End If
            mapViewSelFeats = Nothing
            ' This last EndWaitCursor also resets the cursor on the paths that turned it on
            ' without turning it off.
            objGMApp.EndWaitCursor()
        End If
    End Sub

    ''' <summary>
    ''' Searches a 1-based legend entry collection and its container children. It returns False when
    ''' nothing is selected, True with outSelectedLegEntry set when exactly one entry is selected,
    ''' and True with outSelectedLegEntry set to Nothing when two or more are. For example, with
    ''' entries A and B both selected, A sets the output and retVal, then B finds retVal already
    ''' True, clears the output and returns True.
    ''' </summary>
    Private Function FoundSelectedLegendEntry(ByVal LegEntries As Object, ByRef outSelectedLegEntry As Object) As Boolean
        'recursive function to check an array of legend entries for selected ones
        Dim retVal As Boolean = False
        For i As Integer = 1 To CInt(LegEntries.Count)
            With LegEntries.Item(i)
                If .Selected Then
                    If retVal = True Then
                        outSelectedLegEntry = Nothing
                        Return True
                    Else
                        outSelectedLegEntry = LegEntries.Item(i)
                        Try
                            ' Any failure while loading is rethrown as an exception whose message
                            ' is msgDataLoadError, which the start handler recognises by its text.
                            .LoadData() 'need to load the data so the geom field name is avail for recordsets
                            If .DisplayEntries.Count > 0 Then
                                .DisplayEntries.Item(1).LoadData() 'recurse one more level to find the first actual field in the legend entry to use the geom field name from
                            End If
                        Catch ex As Exception
                            Throw New Exception(My.Resources.frmGM2GeoJSONStrings.msgDataLoadError)
                        End Try
                        retVal = True 'there can still be selectable entries in this selected entry's children, so remember we found one and keep looking
                    End If
                End If
                ' Only entries outside the four leaf types are searched for child entries.
                If Not (.Type = "RecordLegendEntry" Or .Type = "RasterLegendEntry" Or .Type = "RangeLegendEntry" Or .Type = "UniqueValueLegendEntry") Then
                    If FoundSelectedLegendEntry(.DisplayEntries, outSelectedLegEntry) Then 'recurse in case this entry has children
                        ' The child search returning True with Nothing means it already found
                        ' several selections, so that result is passed straight up.
                        If IsNothing(outSelectedLegEntry) Then
                            Return True
                        Else
                            ' The child search found one entry and this level had already found
                            ' one, so together they make two selections.
                            If retVal = True Then
                                outSelectedLegEntry = Nothing
                                Return True
                            End If
                            retVal = True
                        End If
                    End If
                End If
            End With
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Sets up the save dialog for .geojson files with an overwrite prompt and returns a writer
    ''' that replaces any existing file contents, or returns Nothing if the user cancels; the caller
    ''' owns the writer and must close it.
    ''' </summary>
    Private Function OpenExportFile() As System.IO.StreamWriter
        'set up the Save File Dialog
        SaveFileDialog1.Filter = My.Resources.frmGM2GeoJSONStrings.txtDialogFilter
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.DefaultExt = "geojson"
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.CheckPathExists = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.Title = My.Resources.frmGM2GeoJSONStrings.tleSaveDialog

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then 'show the Save File Dialog
            Return My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Cancelling keeps focus in the box until the text is a whole number from 0 to 16. Accepted
    ''' text is rewritten through CInt, so " 07" becomes "7" and "2.6", which IsNumeric accepts, is
    ''' rounded and shown as "3".
    ''' </summary>
    Private Sub txtNumDigitsAfterDecimal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNumDigitsAfterDecimal.Validating
        If Not IsNumeric(txtNumDigitsAfterDecimal.Text) Then
            MsgBox(My.Resources.frmGM2GeoJSONStrings.msgNumberError, MsgBoxStyle.Critical, My.Resources.frmGM2GeoJSONStrings.tleNumberError)
            txtNumDigitsAfterDecimal.SelectAll()
            e.Cancel = True
        ElseIf CInt(txtNumDigitsAfterDecimal.Text) < 0 Or CInt(txtNumDigitsAfterDecimal.Text) > 16 Then
            MsgBox(My.Resources.frmGM2GeoJSONStrings.msgNumberError, MsgBoxStyle.Critical, My.Resources.frmGM2GeoJSONStrings.tleNumberError)
            txtNumDigitsAfterDecimal.SelectAll()
            e.Cancel = True
        Else
            txtNumDigitsAfterDecimal.Text = CStr(CInt(txtNumDigitsAfterDecimal.Text))
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
