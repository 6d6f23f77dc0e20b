''' <summary>
''' Builds a new PTT_WPT.DAT waypoint file from one of two text sources, carrying over region and
''' type attributes from existing DAT files. The source folder is kept in KLNPath and in saved
''' settings, and the destination is kept in DestinationPath, which TextBox2 mirrors. Convert runs
''' the whole job in a fixed order. It loads the new waypoints, then PTT_WPT.DAT and PTT_SUP.DAT,
''' into three tables of the same shape, and drops new waypoints that PTT_SUP.DAT already holds at
''' the same rough location. It then copies regionID and tail from the old entries, fills defaults,
''' and writes the result with a trailing hexadecimal row count.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Starts from the folder saved in an earlier session, so the source does not need to be picked
    ''' again on each run; it is empty until one has been stored.
    ''' </summary>
    Public KLNPath As String = My.Settings.fsroot
    Public DestinationPath As String
    Private Sub BrowseForFSRootFolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseForFSRootFolderToolStripMenuItem.Click

        Dim myFolder As New FolderBrowserDialog()
        myFolder.ShowNewFolderButton = False
        myFolder.RootFolder = Environment.SpecialFolder.Desktop
        ' A cancelled dialog keeps the folder stored before. The chosen folder is stored with the
        ' PTT_KLN90B subfolder appended. All input files are read from there.
        If myFolder.ShowDialog() <> DialogResult.OK Then Exit Sub
        KLNPath = myFolder.SelectedPath & "\PTT_KLN90B"
        ' Saving the setting makes the choice outlive the program; the field alone would be lost
        ' on exit.
        My.Settings.fsroot = KLNPath
        My.Settings.Save()
        MsgBox("Path stored" & vbCr & KLNPath, MsgBoxStyle.Information, "FS2004 Path")

    End Sub


    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Dim folder As New FolderBrowserDialog()
        folder.ShowNewFolderButton = False
        If folder.ShowDialog() <> DialogResult.OK Then Exit Sub
        DestinationPath = folder.SelectedPath
        ' Assigning the text fires TextBox2_TextChanged, which writes the same value back into
        ' DestinationPath.
        TextBox2.Text = DestinationPath

    End Sub

    Private Sub Convert(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' Only presence is checked; a missing source file is reported later by the catch blocks,
        ' before anything is written to the destination.
        If KLNPath = "" Or TextBox2.Text = "" Then
            MsgBox("Select FS9 root Folder and Destination Folder", MsgBoxStyle.Information, "Fill all the Fields!")
            Exit Sub
        End If
        ' The output file created near the end has this same name, so choosing the source folder
        ' as destination replaces the file being read here.
        Dim MyAIRACDAT As String = KLNPath & "\PTT_WPT.DAT"
        Dim MySUPDAT As String = KLNPath & "\PTT_SUP.DAT"

        ' -----Declarations -----

        Dim i As Integer = 0
        Dim index As Integer
        Dim Pointer As Integer = 0
        Dim ICAOID, strFile As String
        Dim tblKLN90B As DataTable

        '-----------------------------------------
        '--------Open KLN90B waypoints-----------
        '-----------------------------------------
        PBar1.Visible = True
        PBar1.Minimum = 1
        PBar1.Maximum = 9
        PBar1.Step = 1
        PBar1.Value = 1

        PBar1.Value = 2

        ' The index column holds each row's position in this table, because Pointer starts at 0
        ' and rises by one per added row. Later steps use it to reach the table row behind a
        ' DataView hit and store -1 in it to mark a row for removal.
        tblKLN90B = New DataTable()
        With tblKLN90B
            .Columns.Add("index", System.Type.GetType("System.Int32"))
            .Columns.Add("longitude", System.Type.GetType("System.String"))
            .Columns.Add("latitude", System.Type.GetType("System.String"))
            .Columns.Add("icaoID", System.Type.GetType("System.String"))
            .Columns.Add("regionID", System.Type.GetType("System.String"))
            .Columns.Add("tail", System.Type.GetType("System.String"))
            ' RoughLocation is the matching key between tables: the first three characters of
            ' longitude followed by the first three of latitude.
            .Columns.Add("RoughLocation", System.Type.GetType("System.String"))
        End With

        Try
            ' RadioButton1 picks the tab-delimited ISEC.txt source; otherwise the fixed-column
            ' wpNavFIX.txt is read.
            If RadioButton1.Checked Then

                strFile = KLNPath & "\ISEC.txt"
                Using MyISECFile As New FileIO.TextFieldParser(strFile)
                    MyISECFile.TextFieldType = FileIO.FieldType.Delimited
                    MyISECFile.SetDelimiters(vbTab)
                    Dim s As String()

                    While Not MyISECFile.EndOfData
                        Try
                            s = MyISECFile.ReadFields()
                            If s.Length >= 3 Then
                                Dim row As DataRow = tblKLN90B.NewRow()
                                With row
                                    .Item("index") = Pointer
                                    ' Fields are ordered identifier, latitude, longitude. They are
                                    ' wrapped in the same Lon=[...], Lat=[...] and ICAO_ID=[...]
                                    ' forms that the DAT files' fields are compared against and
                                    ' that are written out.
                                    .Item("longitude") = "Lon=[" & s(2) & "]"
                                    .Item("latitude") = "Lat=[" & s(1) & "]"
                                    .Item("icaoID") = "ICAO_ID=[" & s(0) & "]"
                                    .Item("regionID") = ""
                                    .Item("tail") = ""
                                    ' Uses the raw field text, so "-122.5" and "47.6" give
                                    ' "-1247.", the same key that Substring(5, 3) gives for
                                    ' "Lon=[-122.5]" and "Lat=[47.6]" in the DAT tables.
                                    .Item("RoughLocation") = s(2).Substring(0, 3) & s(1).Substring(0, 3)
                                End With

                                tblKLN90B.Rows.Add(row)
                                Pointer = Pointer + 1
                            End If
                        Catch ex As FileIO.MalformedLineException
                            ' Catching per line reports a bad line and lets the While loop
                            ' continue with the next one instead of abandoning the file.
                            MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                        End Try
                    End While
                    '--------Done------------
                End Using
            Else

                strFile = KLNPath & "\wpNavFIX.txt"

                Using MyNavFixFile As New System.IO.StreamReader(strFile)

                    While Not MyNavFixFile.EndOfStream
                        Try
                            Dim Line As String = MyNavFixFile.ReadLine()
                            If Not Line.StartsWith(";") And Line.Length >= 50 Then
                                Dim row As DataRow = tblKLN90B.NewRow()
                                With row
                                    .Item("index") = Pointer
                                    ' Fixed-column layout: identifier in columns 0-5, latitude in
                                    ' 29-38, longitude in 39-49. Lines starting with ";" are comments
                                    ' and, like lines too short to hold all three, are skipped.
                                    .Item("longitude") = "Lon=[" & Trim(Line.Substring(39, 11)) & "]"
                                    .Item("latitude") = "Lat=[" & Trim(Line.Substring(29, 10)) & "]"
                                    .Item("icaoID") = "ICAO_ID=[" & Trim(Line.Substring(0, 6)) & "]"
                                    .Item("regionID") = ""
                                    .Item("tail") = ""
                                    ' Builds the same six-character key as the ISEC branch, from
                                    ' the trimmed column values.
                                    .Item("RoughLocation") = Trim(Line.Substring(39, 11)).Substring(0, 3) & Trim(Line.Substring(29, 10)).Substring(0, 3)
                                End With

                                tblKLN90B.Rows.Add(row)
                                Pointer = Pointer + 1
                            End If

                        Catch ex As FileIO.MalformedLineException
                            MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                        End Try
                    End While
                End Using
                '--------Done------------
            End If

        Catch ex As System.IO.FileNotFoundException

            MsgBox("The new AIRAC waypoints file not found!!" & vbCr & "Use the menu option to select FS Root Directory", MsgBoxStyle.Exclamation, "File missing")
            PBar1.Value = 1
            PBar1.Show()
            Exit Sub
        Catch ex As System.IO.DirectoryNotFoundException

            MsgBox("The new AIRAC waypoints file not found!!" & vbCr & "Use the menu option to select FS Root Directory", MsgBoxStyle.Exclamation, "File missing")
            PBar1.Value = 1
            PBar1.Show()
            Exit Sub
        End Try

        PBar1.PerformStep()

        Pointer = 0

        ' Same column order as tblKLN90B, so ItemArray positions mean the same in every table: 0
        ' index, 4 regionID, 5 tail, 6 RoughLocation.
        Dim tblKLN90BOLD As DataTable
        tblKLN90BOLD = New DataTable()
        With tblKLN90BOLD
            .Columns.Add("index", System.Type.GetType("System.Int32"))
            .Columns.Add("longitude", System.Type.GetType("System.String"))
            .Columns.Add("latitude", System.Type.GetType("System.String"))
            .Columns.Add("icaoID", System.Type.GetType("System.String"))
            .Columns.Add("regionID", System.Type.GetType("System.String"))
            .Columns.Add("tail", System.Type.GetType("System.String"))
            .Columns.Add("RoughLocation", System.Type.GetType("System.String"))
        End With


        Try
            Using MyReader As New FileIO.TextFieldParser(MyAIRACDAT)


                MyReader.TextFieldType = FileIO.FieldType.Delimited
                ' Splitting on spaces also breaks the tail attributes apart, so the Select Case
                ' below joins fields 4 onward again.
                MyReader.SetDelimiters(" ")
                Dim x As String()

                While Not MyReader.EndOfData
                    Try
                        x = MyReader.ReadFields()

                        If x.Length >= 3 Then
                            Dim row As DataRow = tblKLN90BOLD.NewRow()
                            With row
                                .Item("index") = Pointer
                                .Item("longitude") = x(0)
                                .Item("latitude") = x(1)
                                .Item("icaoID") = x(2)
                                .Item("regionID") = x(3)

                                Select Case x.Length
                                    Case 8
                                        ' Example: a line of six fields ending "TYPE=[2]
                                        ' SUB_TYPE=[MRK]" arrives split in two, and Case 6
                                        ' rebuilds that string as the tail.
                                        .Item("tail") = x(4) & " " & x(5) & " " & x(6) & " " & x(7)
                                    Case 7
                                        .Item("tail") = x(4) & " " & x(5) & " " & x(6)
                                    Case 6
                                        .Item("tail") = x(4) & " " & x(5)
                                    Case Else
                                        .Item("tail") = x(4)
                                End Select

                                ' Characters 5 to 7 skip the five-character "Lon=[" or "Lat=["
                                ' prefix, giving the same three leading digits as the new-source
                                ' key.
                                .Item("RoughLocation") = x(0).Substring(5, 3) & x(1).Substring(5, 3)


                            End With

                            tblKLN90BOLD.Rows.Add(row)
                            Pointer = Pointer + 1
                        End If

                    Catch ex As FileIO.MalformedLineException
                        MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                    End Try
                End While
                '------Done---------
            End Using
        Catch ex As System.IO.FileNotFoundException

            MsgBox(" Browse for FS9 root folder PTT_WPT.DAT file not found!!", MsgBoxStyle.Exclamation, "File missing")
            PBar1.Value = 1
            PBar1.Show()
            Exit Sub
        End Try

        PBar1.PerformStep()

        Pointer = 0

        Dim tblKLN90BDAT As DataTable
        tblKLN90BDAT = New DataTable()
        With tblKLN90BDAT
            .Columns.Add("index", System.Type.GetType("System.Int32"))
            .Columns.Add("longitude", System.Type.GetType("System.String"))
            .Columns.Add("latitude", System.Type.GetType("System.String"))
            .Columns.Add("icaoID", System.Type.GetType("System.String"))
            .Columns.Add("regionID", System.Type.GetType("System.String"))
            .Columns.Add("tail", System.Type.GetType("System.String"))
            .Columns.Add("RoughLocation", System.Type.GetType("System.String"))
        End With


        Try
            ' PTT_SUP.DAT is parsed exactly like PTT_WPT.DAT; its rows only decide which new
            ' waypoints are removed.
            Using MyReader As New FileIO.TextFieldParser(MySUPDAT)
                MyReader.TextFieldType = FileIO.FieldType.Delimited
                MyReader.SetDelimiters(" ")
                Dim y As String()

                While Not MyReader.EndOfData
                    Try
                        y = MyReader.ReadFields()

                        If y.Length >= 3 Then

                            Dim row As DataRow = tblKLN90BDAT.NewRow()
                            With row
                                .Item("index") = Pointer
                                .Item("longitude") = y(0)
                                .Item("latitude") = y(1)
                                .Item("icaoID") = y(2)
                                .Item("regionID") = y(3)

                                Select Case y.Length
                                    Case 8
                                        .Item("tail") = y(4) & " " & y(5) & " " & y(6) & " " & y(7)
                                    Case 7
                                        .Item("tail") = y(4) & " " & y(5) & " " & y(6)
                                    Case 6
                                        .Item("tail") = y(4) & " " & y(5)
                                    Case Else
                                        .Item("tail") = y(4)
                                End Select

                                .Item("RoughLocation") = y(0).Substring(5, 3) & y(1).Substring(5, 3)

                            End With

                            Pointer = Pointer + 1

                            tblKLN90BDAT.Rows.Add(row)
                        End If
                    Catch ex As FileIO.MalformedLineException
                        MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                    End Try

                End While

            End Using
        Catch ex As System.IO.FileNotFoundException

            MsgBox("Browse for FS9 root folder PTT_SUP.DAT file not found!!", MsgBoxStyle.Exclamation, "File missing")
            PBar1.Value = 1
            PBar1.Show()
            Exit Sub
        End Try

        PBar1.PerformStep()


        '----------------------------------------------
        '----Search the SUP.DAT waypoints for matches-----
        '---Eliminate the matching waypoints from KLN90B
        '---The same waypoint may be present in KLN90B & KLN90BOLD but different location
        '------In this case both waypoints are to be applied with proper regionID & Tail------
        '-----------------------------------------------------

        Dim KLN90BSorted As DataView = tblKLN90BOLD.DefaultView
        ' FindRows searches on the view's Sort column, so each view must be sorted before it is
        ' searched.
        KLN90BSorted.Sort = "icaoID ASC"

        Dim KLN90BDATSorted As DataView = tblKLN90BDAT.DefaultView
        KLN90BDATSorted.Sort = "icaoID ASC"

        Dim KLN90BSortedNEW As DataView = tblKLN90B.DefaultView
        KLN90BSortedNEW.Sort = "icaoID ASC"

        Dim SearchResult() As DataRowView
        ' A new waypoint is marked for removal when a PTT_SUP.DAT entry has the same whole ICAO_ID
        ' string and the same rough location. Entries with the same ID at another location stay.
        For i = 0 To tblKLN90BDAT.Rows.Count - 1

            ICAOID = tblKLN90BDAT.Rows(i).Item("icaoID")

            SearchResult = KLN90BSortedNEW.FindRows(ICAOID)

            If SearchResult.Length Then
                For index = 0 To SearchResult.Length - 1
                    If tblKLN90BDAT.Rows(i).Item("RoughLocation") = SearchResult(index).Row.ItemArray(6) Then
                        ' Checking for -1 keeps a row already marked by an earlier match from
                        ' being used as Rows(-1). Changing index does not touch the icaoID sort
                        ' key, so the view stays in order.
                        If Not SearchResult(index).Row.ItemArray(0) = -1 Then
                            tblKLN90B.Rows(SearchResult(index).Row.ItemArray(0)).Item("index") = -1

                        End If
                    End If
                Next
            End If
        Next

        ' Rows still in the Added state would be removed from Rows at once by Delete, shifting
        ' positions under the loop below. After AcceptChanges they are Unchanged, so Delete only
        ' marks them.
        tblKLN90B.AcceptChanges()


        ' ''---------------------------------------------
        ' ''---Search the KLN90B list for 'GPS waypoints USER9999XX'
        ' ''-----delete them based on the checkbox------
        ' ''----USER9999*****************************---

        If CheckBox1.Checked = False Then
            For i = 0 To tblKLN90B.Rows.Count - 1
                If IsNumeric(tblKLN90B.Rows(i).Item("icaoID").substring(9, 1)) Or IsNumeric(tblKLN90B.Rows(i).Item("icaoID").substring(10, 1)) Then
                    tblKLN90B.Rows(i).Item("index") = -1
                End If
            Next
        End If

        '--- Delete the waypoints from the tblKLN90B correspondingly

        i = 0
        ' Deleted rows stay in the collection until the AcceptChanges below, so Rows.Count is
        ' constant here and i visits every row once.
        While Not i = tblKLN90B.Rows.Count
            If tblKLN90B.Rows(i).Item("index") = -1 Then
                tblKLN90B.Rows(i).Delete()
            End If
            i = i + 1
        End While

        tblKLN90B.AcceptChanges()

        ' ''--------------------------------------------------
        ' ''-----Edit the index of the waypoints-------
        ' ''------------------------------

        For i = 0 To tblKLN90B.Rows.Count - 1
            tblKLN90B.Rows(i).Item("index") = i
        Next

        PBar1.PerformStep()

        ' ''--------------------------------------------------
        ' ''-----Attribute RegionID and Tail to original waypoints-------
        ' ''------------------------------

        KLN90BSortedNEW.Sort = "icaoID"

        ' For each new waypoint, PTT_WPT.DAT entries with the same ID and rough location supply
        ' regionID and tail. When several entries match, the last one in the view's order is kept.
        For i = 0 To tblKLN90B.Rows.Count - 1

            ICAOID = tblKLN90B.Rows(i).Item("icaoID")

            SearchResult = KLN90BSorted.FindRows(ICAOID)
            If SearchResult.Length > 0 Then
                For index = 0 To SearchResult.Length - 1
                    If SearchResult(index).Row.ItemArray(6) = tblKLN90B.Rows(i).Item("RoughLocation") Then
                        With tblKLN90B.Rows(i)
                            .Item("regionID") = SearchResult(index).Row.ItemArray(4)
                            .Item("tail") = SearchResult(index).Row.ItemArray(5)
                        End With
                    End If
                Next
            End If
        Next

        PBar1.PerformStep()

        ' ''--------------------------------------------------
        ' ''-----Sort the tblKLN90B list and populate missing attributes based on roughLocation
        ' ''------------------------------

        KLN90BSortedNEW.Sort = "RoughLocation ASC"
        For i = 0 To tblKLN90BOLD.Rows.Count - 1

            ICAOID = tblKLN90BOLD.Rows(i).Item("RoughLocation")
            SearchResult = KLN90BSortedNEW.FindRows(ICAOID)
            If SearchResult.Length Then
                For index = 0 To SearchResult.Length - 1
                    ' After the first copy the regionID is no longer empty, so the first old row
                    ' in table order with that key wins, unless its own regionID was empty.
                    If SearchResult(index).Row.ItemArray(4) = "" Then
                        With tblKLN90B.Rows(SearchResult(index).Row.ItemArray(0))
                            .Item("regionID") = tblKLN90BOLD.Rows(i).Item("regionID")
                            .Item("tail") = tblKLN90BOLD.Rows(i).Item("tail")
                        End With
                    End If
                Next
            End If
        Next

        tblKLN90B.AcceptChanges()

        PBar1.PerformStep()

        ' ''--------------------------------------------------
        ' ''---------Waypoints without regionID or Tail attributes---
        ' ''-------------------------------------------

        For i = 0 To tblKLN90B.Rows.Count - 1
            ' Rows lacking either attribute get both defaults, so no written line carries an empty
            ' regionID or tail.
            If tblKLN90B.Rows(i).Item("regionID") = "" Or tblKLN90B.Rows(i).Item("tail") = "" Then
                tblKLN90B.Rows(i).Item("regionID") = "REGION_ID=[0]"
                tblKLN90B.Rows(i).Item("tail") = "TYPE=[2] SUB_TYPE=[MRK]"
            End If
        Next

        tblKLN90B.AcceptChanges()
        PBar1.PerformStep()


        ' ''-----------------------------------------------------
        Dim myFile As System.IO.StreamWriter
        Dim str As String

        ' CreateText replaces any existing PTT_WPT.DAT in the destination.
        myFile = System.IO.File.CreateText(DestinationPath & "\" & "PTT_WPT.DAT")

        With tblKLN90B
            For i = 0 To tblKLN90B.Rows.Count - 1
                ' Each line is longitude, latitude, ID, region and tail joined by single spaces,
                ' the same layout the parser above splits.
                str = .Rows(i).Item("longitude") & " " & .Rows(i).Item("latitude") & " " & .Rows(i).Item("icaoID") & " " & .Rows(i).Item("regionID") & " " & .Rows(i).Item("tail")
                myFile.WriteLine(str)
                myFile.Flush()

            Next
            ' The last line is the row count in hexadecimal, padded to eight digits; 300 rows give
            ' "0000012C".
            str = Hex(tblKLN90B.Rows.Count).PadLeft(8, "0")
            myFile.WriteLine(str)


            myFile.Close()
        End With
        PBar1.PerformStep()
        MsgBox("Update Complete", MsgBoxStyle.Exclamation, "Done")

        PBar1.Value = 1

    End Sub


    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        ' Typing a path by hand updates DestinationPath too, so the browse button is not the only
        ' way to set it.
        DestinationPath = TextBox2.Text


    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Makes ISEC.txt the default source when the form opens.
        RadioButton1.Checked = True

    End Sub
End Class
