' Rebuilds three in-memory tables (Faktury, FakturyPoz, Firmy) and binds Faktury to the grid dgv2,
' where only a selection checkbox and a few summary columns are shown. It then reads an XML export
' and walks its DOKUMENTY groups. Each DOKUMENT element is handed to the import routine for its
' group's TYP value. Both methods share form state: the tables, the status label and progress bar,
' the abort flags PrzerwijImport and ffm.przerwij, fsDok_Id, and the DateImportMin/DateImportMax
' pair.
Imports System.Xml
Imports Microsoft.Win32
Imports System.Data
Imports InsERT
Imports System.Data.SqlClient
Imports DbManLib

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns whatever DodajKHDetal returns once the schema and grid are rebuilt. Returns False if
    ''' any step throws.
    ''' </summary>
    Public Function CzyscTabeleDanych() As Boolean
        Try
            ' The grid is unbound first because a DataGridView refuses Rows.Clear while it has a
            ' DataSource.
            dgv2.DataSource = Nothing
            ' Auto-sizing is off while columns are rebuilt and is switched to Fill only after
            ' every column is configured.
            dgv2.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            dgv2.Rows.Clear()
            dgv2.Columns.Clear()
            ' Each table loses its rows and its columns, so repeated calls can add the same column
            ' names again without a duplicate-name exception.
            Faktury.Clear()
            Faktury.Rows.Clear()
            Faktury.Columns.Clear()
            FakturyPoz.Clear()
            FakturyPoz.Rows.Clear()
            FakturyPoz.Columns.Clear()
            Firmy.Clear()
            Firmy.Rows.Clear()
            Firmy.Columns.Clear()

            ' Line schema: three parallel sets of netto/vat/brutto decimals (plain, Kon, Pop),
            ' plus koszt and the VAT rate and id.
            FakturyPoz.Columns.Add("poz_DoDok_id", Type.GetType("System.Int32"))
            FakturyPoz.Columns.Add("poz_vatprc", Type.GetType("System.Decimal"))
            FakturyPoz.Columns.Add("poz_vatId", Type.GetType("System.String"))

            FakturyPoz.Columns.Add("poz_netto", Type.GetType("System.Decimal"))
            FakturyPoz.Columns.Add("poz_vat", Type.GetType("System.Decimal"))
            FakturyPoz.Columns.Add("poz_brutto", Type.GetType("System.Decimal"))
            FakturyPoz.Columns.Add("poz_koszt", Type.GetType("System.Decimal"))

            FakturyPoz.Columns.Add("poz_nettoKon", Type.GetType("System.Decimal"))
            FakturyPoz.Columns.Add("poz_vatKon", Type.GetType("System.Decimal"))
            FakturyPoz.Columns.Add("poz_bruttoKon", Type.GetType("System.Decimal"))

            FakturyPoz.Columns.Add("poz_nettoPop", Type.GetType("System.Decimal"))
            FakturyPoz.Columns.Add("poz_vatPop", Type.GetType("System.Decimal"))
            FakturyPoz.Columns.Add("poz_bruttoPop", Type.GetType("System.Decimal"))

            ' Contractor schema repeats the kh_ fields of Faktury and adds kh_nazwaPelna and
            ' kh_asid.
            Firmy.Columns.Add("kh_typ", Type.GetType("System.Int32"))
            Firmy.Columns.Add("kh_symbol", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_nazwa", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_nazwaPelna", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_adres", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_miasto", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_kodPocztowy", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_nip", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_asid", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_Panstwo", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_PanstwoKod", Type.GetType("System.String"))
            Firmy.Columns.Add("kh_UERej", Type.GetType("System.Boolean"))

            ' Invoice schema; zaznacz is the only column the user can edit in the grid.
            Faktury.Columns.Add("zaznacz", Type.GetType("System.Boolean"))
            Faktury.Columns.Add("dok_Id", Type.GetType("System.Int32"))
            Faktury.Columns.Add("dok_Typ", Type.GetType("System.Int32"))
            Faktury.Columns.Add("dok_Rodzaj", Type.GetType("System.String"))
            Faktury.Columns.Add("dok_WNT", Type.GetType("System.Int32"))

            Faktury.Columns.Add("dok_numer", Type.GetType("System.String"))
            Faktury.Columns.Add("dok_numerKor", Type.GetType("System.String"))
            Faktury.Columns.Add("dok_numerOrg", Type.GetType("System.String"))
            Faktury.Columns.Add("id", Type.GetType("System.Int32"))
            Faktury.Columns.Add("szablon_id", Type.GetType("System.Int32"))
            Faktury.Columns.Add("szablon_nazwa", Type.GetType("System.String"))
            Faktury.Columns.Add("dok_DataWystaw", Type.GetType("System.DateTime"))
            Faktury.Columns.Add("dok_DataWystawKor", Type.GetType("System.DateTime"))
            Faktury.Columns.Add("dok_dataOperacji", Type.GetType("System.DateTime"))
            Faktury.Columns.Add("dok_dataOtrzymania", Type.GetType("System.DateTime"))
            Faktury.Columns.Add("dok_dataTermin", Type.GetType("System.DateTime"))
            Faktury.Columns.Add("dok_FormaPlatn", Type.GetType("System.String"))

            Faktury.Columns.Add("dok_WartNetto", Type.GetType("System.Decimal"))
            Faktury.Columns.Add("dok_WartVat", Type.GetType("System.Decimal"))
            Faktury.Columns.Add("dok_WartBrutto", Type.GetType("System.Decimal"))
            Faktury.Columns.Add("dok_Koszt", Type.GetType("System.Decimal"))

            Faktury.Columns.Add("dok_Uwagi", Type.GetType("System.String"))
            Faktury.Columns.Add("kh_typ", Type.GetType("System.Int32"))
            Faktury.Columns.Add("kh_symbol", Type.GetType("System.String"))
            Faktury.Columns.Add("kh_nazwa", Type.GetType("System.String"))
            Faktury.Columns.Add("kh_adres", Type.GetType("System.String"))
            Faktury.Columns.Add("kh_miasto", Type.GetType("System.String"))

            Faktury.Columns.Add("kh_kodPocztowy", Type.GetType("System.String"))
            Faktury.Columns.Add("kh_nip", Type.GetType("System.String"))
            Faktury.Columns.Add("dok_status", Type.GetType("System.Int32"))

            Faktury.Columns.Add("kh_Panstwo", Type.GetType("System.String"))
            Faktury.Columns.Add("kh_PanstwoKod", Type.GetType("System.String"))
            Faktury.Columns.Add("kh_UERej", Type.GetType("System.Boolean"))

            ' Binding generates one grid column per DataColumn under the same name, which is why
            ' the name lookups below succeed. Every column is hidden and locked first, then the
            ' wanted ones are revealed.
            dgv2.DataSource = Faktury

            For Each col As DataColumn In Faktury.Columns
                dgv2.Columns(col.ColumnName).Visible = False
                dgv2.Columns(col.ColumnName).ReadOnly = True
            Next

            ' DisplayIndex values 0 to 8 set the on-screen order independently of the table's
            ' column order.
            dgv2.Columns("zaznacz").Visible = True
            dgv2.Columns("zaznacz").ReadOnly = False
            dgv2.Columns("zaznacz").HeaderText = "Wybierz"
            dgv2.Columns("zaznacz").Width = 60
            dgv2.Columns("zaznacz").Resizable = DataGridViewTriState.NotSet
            dgv2.Columns("zaznacz").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv2.Columns("zaznacz").DisplayIndex = 0

            dgv2.Columns("dok_Rodzaj").Visible = True
            dgv2.Columns("dok_Rodzaj").HeaderText = "Rodzaj"
            dgv2.Columns("dok_Rodzaj").Width = 60
            dgv2.Columns("dok_Rodzaj").DisplayIndex = 1
            dgv2.Columns("dok_Rodzaj").Resizable = DataGridViewTriState.NotSet
            dgv2.Columns("dok_Rodzaj").AutoSizeMode = DataGridViewAutoSizeColumnMode.None

            dgv2.Columns("dok_DataWystaw").Visible = True
            dgv2.Columns("dok_DataWystaw").HeaderText = "Data wystawienia"
            dgv2.Columns("dok_DataWystaw").Width = 75
            dgv2.Columns("dok_DataWystaw").DisplayIndex = 2
            dgv2.Columns("dok_DataWystaw").Resizable = DataGridViewTriState.NotSet
            dgv2.Columns("dok_DataWystaw").AutoSizeMode = DataGridViewAutoSizeColumnMode.None

            dgv2.Columns("kh_nazwa").Visible = True
            dgv2.Columns("kh_nazwa").HeaderText = "Firma"
            ' FillWeight only takes effect once Fill mode is set at the end. The fixed columns
            ' above keep their Width because their AutoSizeMode is None.
            dgv2.Columns("kh_nazwa").FillWeight = 200
            dgv2.Columns("kh_nazwa").DisplayIndex = 3

            dgv2.Columns("dok_numer").Visible = True
            dgv2.Columns("dok_numer").HeaderText = "Numer"
            dgv2.Columns("dok_numer").FillWeight = 90
            dgv2.Columns("dok_numer").DisplayIndex = 4

            dgv2.Columns("dok_WartNetto").Visible = True
            dgv2.Columns("dok_WartNetto").HeaderText = "Wartość netto"
            dgv2.Columns("dok_WartNetto").FillWeight = 90
            dgv2.Columns("dok_WartNetto").DisplayIndex = 5
            ' Group separators appear every three digits and two decimals are always shown, e.g.
            ' 1234567.5 displays as 1,234,567.50 in the current culture's separators.
            dgv2.Columns("dok_WartNetto").DefaultCellStyle.Format = "###,###,###,##0.00"
            dgv2.Columns("dok_WartNetto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            dgv2.Columns("dok_WartBrutto").Visible = True
            dgv2.Columns("dok_WartBrutto").HeaderText = "Wartość brutto"
            dgv2.Columns("dok_WartBrutto").FillWeight = 90
            dgv2.Columns("dok_WartBrutto").DisplayIndex = 6
            dgv2.Columns("dok_WartBrutto").DefaultCellStyle.Format = "###,###,###,##0.00"
            dgv2.Columns("dok_WartBrutto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            dgv2.Columns("dok_Uwagi").Visible = True
            dgv2.Columns("dok_Uwagi").HeaderText = "Uwagi"
            dgv2.Columns("dok_Uwagi").FillWeight = 200
            dgv2.Columns("dok_Uwagi").DisplayIndex = 7

            dgv2.Columns("szablon_nazwa").Visible = True
            dgv2.Columns("szablon_nazwa").HeaderText = "Szablon"
            dgv2.Columns("szablon_nazwa").FillWeight = 200
            dgv2.Columns("szablon_nazwa").DisplayIndex = 8

            ' An empty sort keeps rows in insertion order; import_as later sorts the view by issue
            ' date.
            Faktury.DefaultView.Sort = ""

            dgv2.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Assigning to the function name sets the result without leaving, so the reset of
            ' fsDok_Id below still runs.
            CzyscTabeleDanych = DodajKHDetal()

            ' fsDok_Id is reset to 1 only when nothing above threw.
            fsDok_Id = 1

        Catch ex As Exception
            ' On any exception the error is reported and fsDok_Id is left unchanged.
            blad("Bład czyszczenia tabel wewnętrznych", ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Imports one XML file into the shared tables. A load failure or a wrong root structure is
    ''' reported through blad and ends the method before any group is processed.
    ''' </summary>
    Private Sub import_as(ByVal plik As String)




        Dim dokNodes As XmlNodeList
        Dim nodes_Dane As XmlNodeList
        Dim inv_type As String

        Dim doc As XmlDocument = New XmlDocument()
        ' Lets the form repaint before a possibly long XML load.
        Application.DoEvents()


        Try
            doc.Load(plik)
        Catch ex As Exception
            blad("Błąd ładowania pliku xml: " & plik, ex)
            Exit Sub
        End Try
        ' The current status text is saved here and restored after the loop.
        Dim lb_status0 As String = lb_status.Text.Trim
        ' The range is seeded inverted (minimum at the latest date, maximum at the earliest), so
        ' the first real date compared against either seed replaces it.
        DateImportMin = DateSerial(2099, 12, 31)
        DateImportMax = DateSerial(1980, 1, 1)


        Dim nl = doc.GetElementsByTagName("LISTA_DOKUMENTOW")
        ' Exactly one LISTA_DOKUMENTOW element anywhere in the document is required; zero or
        ' several are rejected.
        If nl.Count <> 1 Then
            blad("Podany plik nie jest plikiem eksportu AutoStacji: " & plik)
            Exit Sub
        End If

        ' ChildNodes can include nodes of any kind; anything not named DOKUMENTY is skipped by the
        ' name check below.
        dokNodes = nl.Item(0).ChildNodes

        If dokNodes.Count = 0 Then
            blad("Podany plik nie zawiera danych dokumentów")
            Exit Sub
        End If

        For j = 0 To dokNodes.Count - 1
            If dokNodes(j).Name = "DOKUMENTY" Then
                If dokNodes(j).Attributes.Count > 0 Then
                    ' Only the first attribute is inspected, so TYP must be the element's first
                    ' attribute or the group is ignored.
                    If dokNodes(j).Attributes(0).Name = "TYP" Then

                        inv_type = dokNodes(j).Attributes(0).Value
                        nodes_Dane = dokNodes(j).ChildNodes

                        ' Groups with any other TYP value are skipped without a log entry.
                        If inv_type = "MG" Or inv_type = "SP" Or inv_type = "RK" Or inv_type = "ZK" Then
                            ' Progress restarts at 0 for each accepted group.
                            pg1.Value = 0

                            lb_status.Text = "Import: " & inv_type
                            LogOpis(lb_status.Text)
                            LogImport("Import Dokumentów: " & inv_type & vbCrLf)
                            Me.Refresh()
                            Application.DoEvents()


                            For i = 0 To nodes_Dane.Count - 1

                                ' Division with / is floating point, then truncated. For example,
                                ' i = 4 of 8 nodes gives (5/8)*100 = 62.5, shown as 62; the last
                                ' node always gives 100.
                                pg1.Value = CInt(Int(((i + 1) / nodes_Dane.Count) * 100))

                                LogPrc(pg1.Value)

                                ' True when i is a multiple of 10 (0, 10, 20…). Messages are then
                                ' pumped so the form stays responsive and any handler setting the
                                ' abort flags can run before they are checked.
                                If i / 10 = Int(i / 10) Then
                                    Application.DoEvents()
                                End If

                                ' Checked before every node. Breaking here leaves the inner loop;
                                ' the check after the loop then leaves the outer loop as well,
                                ' skipping the "Zaimportowano" log line.
                                If PrzerwijImport Or ffm.przerwij Then
                                    LogImport("Przerwano !!!!" & vbCrLf)
                                    Exit For
                                End If

                                With nodes_Dane(i)
                                    ' Only DOKUMENT children are dispatched, but other child nodes
                                    ' still count toward the progress percentage.
                                    If .Name = "DOKUMENT" Then
                                        Select Case inv_type
                                            Case "MG"
                                                Import_PZWZ(nodes_Dane(i))
                                            Case "SP"
                                                Import_FS(nodes_Dane(i))
                                            Case "RK"
                                                Import_KPKW(nodes_Dane(i))
                                            Case "ZK"
                                                Import_FZ(nodes_Dane(i))
                                        End Select
                                    End If
                                End With
                            Next

                            If PrzerwijImport Or ffm.przerwij Then
                                Exit For
                            End If

                            LogImport("  Zaimportowano..." & vbCrLf)
                        End If
                    End If
                End If
            End If

            ' Repeats the abort check for groups that were skipped, so cancellation also stops the
            ' scan of the remaining groups.
            If PrzerwijImport Or ffm.przerwij Then
                Exit For
            End If


        Next
        ' Rebinds the grid to Faktury after the import loop.
        dgv2.DataSource = Faktury
        lb_status.Text = lb_status0


        ' Binding a DataTable shows its DefaultView, so this ascending sort on issue date is what
        ' the grid displays.
        Faktury.DefaultView.Sort = "dok_DataWystaw"

        Exit Sub

    End Sub


End Class
