Imports System.Web
Imports System.Web.UI
Imports System.Web.SessionState
Imports System.IO
Imports System.Xml

Imports _Comunes
Imports _Comunes.cUtilCadena
Imports _Apunte.cApunteGen
Imports _UtilCr.cCrystal

''' <summary>
''' Serves an administrative SQL console that stays hidden until a user with the right feature flag
''' and SUPERADMINISTRADOR rights has posted back with the ButtonRet counter above three. Page_Load
''' rebuilds the console controls on every qualifying postback so that their dynamically wired click
''' handlers can fire, and Page_Unload stores the per-window state object in Session. SQL text is
''' screened against two keyword lists. Statements with a NoUsar word are refused outright.
''' Statements with a CuidadoCon word are first trial-run, and their string hash is stored until the
''' user confirms or cancels. Any other SQL runs with ForzarRollback set.
''' </summary>
Public Class WFSelectorGeneral
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    Protected WithEvents MiXUACOMPATIBLE As HtmlControls.HtmlMeta
    Protected WithEvents MyFavicon As HtmlControls.HtmlLink
    Protected WithEvents MyStylesheet As HtmlControls.HtmlLink
    Protected WithEvents MyDiv As HtmlControls.HtmlGenericControl
    Protected WithEvents WFInfo_PieMsj As HtmlControls.HtmlGenericControl
    Protected WithEvents Info As HtmlControls.HtmlGenericControl
    Protected WithEvents Panel1 As WebControls.Panel
    Protected WithEvents DivAdicionalInfo As HtmlControls.HtmlGenericControl
    Protected WithEvents OkCancel As HtmlControls.HtmlGenericControl
    Protected WithEvents ButtonRet As WebControls.Button
    Protected WithEvents AdicionalInfo As HtmlControls.HtmlGenericControl
    Protected WithEvents IfrDnx As HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Holds the connection string's hash, written on the first GET and compared by
    ''' preventNewSession on each postback.
    ''' </summary>
    Protected WithEvents infoprevent As HtmlControls.HtmlInputHidden
    Protected WithEvents form1 As HtmlControls.HtmlForm
    Protected WithEvents MyBody As HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Starts as a fresh instance on every request; on postback RecuperarDatosTrasPostback replaces
    ''' it with the copy stored in Session under the window's key.
    ''' </summary>
    Protected pAux As New cWFSelectorGeneralAux_

    Protected TxtSql As HtmlControls.HtmlTextArea
    Protected BtEject As New WebControls.Button
    Protected BtBorrar As New HtmlControls.HtmlInputButton
    Protected BtConfirmar As New WebControls.Button
    Protected BtCancelar As New WebControls.Button
    Protected DivBotones As New HtmlControls.HtmlGenericControl("div")

    ''' <summary>
    ''' Taken from the C query value so that several console windows opened via BTNuevaVentana each
    ''' keep separate session state.
    ''' </summary>
    Protected NumVentana As Integer = 0

    Protected DivResultados As HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Characters that count as part of an identifier; ComprobarPalabrAClaveSQL uses them to tell a
    ''' whole keyword from part of a longer name.
    ''' </summary>
    Private Caracteres As String = "abcdefghijklmnopqrstuvwxyz1234567890_"

    ''' <summary>
    ''' SQL containing any of these whole words is never run or exported.
    ''' </summary>
    Private NoUsar As String() = {"commit", "transaction", "alter", "drop", "create", "rollback"}
    ''' <summary>
    ''' These words need a trial run and an explicit confirmation before the SQL runs; the Excel
    ''' export refuses them.
    ''' </summary>
    Private CuidadoCon As String() = {"insert", "update", "delete", "exec"}

    ''' <summary>
    ''' Runs in the browser only, clearing the textarea and results without a postback; both element
    ''' IDs must match those set in MostrarAdicionalInfo.
    ''' </summary>
    Private Const SCRIPTBORRAR As String = "document.getElementById('txtSqlTextArea').value=''; document.getElementById('DivResultados').innerHTML='';"

    Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing

#Region "  Inicio Página  "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A non-numeric or missing C leaves window 0, so the key becomes "WFSelectorGeneral0".
        If IsNumeric(Request.QueryString("C")) Then NumVentana = CInt(Val(Request.QueryString("C")))

        pAux.vSesionName = "WFSelectorGeneral" & NumVentana

        MyBody.Attributes("onload") = String.Empty

        pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, False, Nothing, False, False, False, 0, True)


        ' Only set on the first request; later postbacks carry the value back, and
        ' preventNewSession compares it.
        If Not Page.IsPostBack Then infoprevent.Value = pAux.pb_Com.BaseDatos.ConnectionString.GetHashCode.ToString()


        ' The order matters: state must be restored from Session before PulsacionesRet and
        ' LastSQLHash are read to choose what to show.
        If Page.IsPostBack Then
            RecuperarDatosTrasPostback()
            If Not pAux.pb_Com.Habilitado("CONFIG_UTIL_SELECTOR_GENERAL") Then
                OcultarAdicionalInfo()
            Else
                ' ButtonRet_Click runs after Load, so this check sees the count from earlier
                ' clicks: clicks one to four raise it from 0 to 4, and the console first appears
                ' on the fifth postback.
                If pAux.PulsacionesRet > 3 And pAux.pb_Com.SUPERADMINISTRADOR Then
                    MostrarAdicionalInfo()
                Else
                    OcultarAdicionalInfo()
                End If
            End If
        Else
            ' A fresh GET always hides the console and resets the counter, so the unlock sequence
            ' must be repeated.
            OcultarAdicionalInfo()
            pAux.PulsacionesRet = 0
        End If

    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Runs on every request, including GETs, so the counter reset on a fresh load is stored
        ' too.
        Session("WFSelectorGeneral" & NumVentana) = pAux
        cUtilMisc.SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub

    Private Sub preventNewSession()
        ' A mismatch means the posted page came from a different connection string than the
        ' current session's. The user is then redirected with the session-expired message.
        If IsPostBack AndAlso infoprevent.Value <> pAux.pb_Com.BaseDatos.ConnectionString.GetHashCode.ToString() Then
            cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬Debido a un tiempo de inactividad la sesión ha caducado. Si quiere continuar deberá identificarse de nuevo", Nothing), Response, Session, "", True, 0, False)
        End If
    End Sub

    Private Sub RecuperarDatosTrasPostback()
        ' Keeps the freshly prepared instance so that the redirect message can still use its
        ' pb_Com when nothing was stored in Session.
        Dim pAuxNuevo As cWFSelectorGeneralAux_ = pAux
        pAux = CType(Session("WFSelectorGeneral" & NumVentana), cWFSelectorGeneralAux_)
        If pAux Is Nothing Then
            pAux = pAuxNuevo
            cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬Debido a un tiempo de inactividad la sesión ha caducado. Si quiere continuar deberá identificarse de nuevo", Nothing), Response, Session, "", True, 0, False)
        Else
            ' The stored object is reused across requests, so its database connection is reopened
            ' before any handler uses it.
            pAux.ReabrirBD_()
            pAux.vSesionName = "WFSelectorGeneral" & NumVentana
        End If
    End Sub


    Private Sub OcultarAdicionalInfo()
        AdicionalInfo.Style("display") = "none"
        DivAdicionalInfo.Style("display") = "none"

        ' Clearing the container drops any console controls, so none of their handlers can run on
        ' this request.
        DivAdicionalInfo.Controls.Clear()

        Info.Style("display") = "block"
        MyDiv.Style("display") = "inline"

        MyDiv.InnerText = pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing)

    End Sub

    ''' <summary>
    ''' Builds the console controls again on each postback. IDs and handler wiring must match the
    ''' previous render so that ASP.NET can restore TxtSql's posted value and raise the clicked
    ''' button's event.
    ''' </summary>
    Private Sub MostrarAdicionalInfo()
        AdicionalInfo.Style("display") = "inline"
        DivAdicionalInfo.Style("display") = "inline"
        Info.Style("display") = "none"

        MyDiv.Style("display") = "none"
        MyDiv.InnerText = ""

        ButtonRet.Style("display") = "none"

        ' Replaces the instance created at field initialisation, so the Bloquear/Desbloquear
        ' routines act on the control that is actually rendered.
        DivBotones = New HtmlControls.HtmlGenericControl("div")
        DivBotones.Style("white-space") = "nowrap"
        DivBotones.Style("width") = "100%"
        DivBotones.Style("text-align") = "left"
        DivBotones.Style("padding") = "5px"

        DivBotones.Attributes("class") = " PWFondoCabecera "

        Dim S As New HtmlControls.HtmlGenericControl("span")
        S.InnerText = pAux.pb_Com.BaseDatos.DataBaseName & "    "
        S.Style("padding-left") = "5px"

        BtEject.Text = "Ejecutar"
        BtEject.CssClass = " btn btn-default PWButton "
        AddHandler BtEject.Click, AddressOf ButtonEject_Click
        BtEject.Style("margin-left") = "5px"

        BtBorrar = New HtmlControls.HtmlInputButton
        BtBorrar.Value = "Borrar"
        BtBorrar.Attributes("class") = " btn btn-default PWButton "
        BtBorrar.Attributes("onclick") = SCRIPTBORRAR
        BtBorrar.Style("margin-left") = "5px"

        Dim BTNuevaVentana As New HtmlControls.HtmlInputButton
        BTNuevaVentana.Value = "Nueva ventana + "
        BTNuevaVentana.Attributes("class") = " btn btn-default PWButton "
        ' Opens the same page with C one higher, so the new window stores its state under a
        ' separate session key; from window 0 the new window uses "WFSelectorGeneral1".
        BTNuevaVentana.Attributes("onclick") = "javascript:window.open('./WFSelectorGeneral.aspx?C=" & (NumVentana + 1).ToString & "','','toolbar=0,menubar=0,resizable=1,scrollbars=1,fullscreen=0,location=0,directories=0,status=1');"
        BTNuevaVentana.Style("margin-left") = "5px"

        Dim BTEsquemaXML As New WebControls.Button
        BTEsquemaXML.Text = "Actualizar Esquema XML"
        BTEsquemaXML.Attributes("class") = " btn btn-default PWButton "
        AddHandler BTEsquemaXML.Click, AddressOf BTEsquemaXML_Click
        BTEsquemaXML.Style("margin-left") = "5px"

        Dim BT2Excel As New WebControls.Button
        BT2Excel.Text = "Excel"
        BT2Excel.Attributes("class") = " btn btn-default PWButton "
        AddHandler BT2Excel.Click, AddressOf BT2Excel_Click
        BT2Excel.Style("margin-left") = "5px"

        DivBotones.Controls.Add(S)
        DivBotones.Controls.Add(BtEject)
        DivBotones.Controls.Add(BT2Excel)
        DivBotones.Controls.Add(BtBorrar)
        DivBotones.Controls.Add(BTEsquemaXML)
        DivBotones.Controls.Add(BTNuevaVentana)

        DivAdicionalInfo.Controls.Add(DivBotones)

        DivAdicionalInfo.Controls.Add(cUtilMisc.fAux_SaltoLinea)

        TxtSql = New HtmlControls.HtmlTextArea
        ' A fixed ID keeps the posted SQL text bound across postbacks and is the ID SCRIPTBORRAR
        ' clears.
        TxtSql.ID = "txtSqlTextArea"
        TxtSql.Style("width") = "100%"
        TxtSql.Style("height") = "300px"
        TxtSql.Style("padding") = "0px 5px 0px 5px"

        DivAdicionalInfo.Controls.Add(TxtSql)

        DivAdicionalInfo.Controls.Add(cUtilMisc.fAux_SaltoLinea)
        DivAdicionalInfo.Controls.Add(cUtilMisc.fAux_SaltoLinea)

        DivResultados = New HtmlControls.HtmlGenericControl("div")
        DivResultados.ID = "DivResultados"

        DivAdicionalInfo.Controls.Add(DivResultados)

        ' A trial run that is still pending confirmation survives postbacks, so the confirm and
        ' cancel buttons and the locked state are rebuilt here.
        If Not IsNull(pAux.LastSQLHash) Then
            CrearBotonesDeConfirmarCancelar()
            BloquearbotonesPrincipales()
        End If

    End Sub

    ''' <summary>
    ''' Regenerates the XML schema through pb_Com and reports success or a logged error as an alert.
    ''' </summary>
    Protected Sub BTEsquemaXML_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        preventNewSession()
        Try
            pAux.pb_Com.GenerarEsquemaXMLV1()
            cUtilMisc.sMensajeAlert(pAux.pb_Com.GetWord("¬Se ha actualizado el esquema XML", Nothing), String.Empty, eTiposDeAlert.Info, Me.Page, "MyBody")
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, pAux.pb_Com, "BTEsquemaXML_Click", Me.Page, MyBody.ID)
        End Try
    End Sub

    Protected Sub BT2Excel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        preventNewSession()
        Try
            Dim PalabraProblema As String = String.Empty

            ' The export refuses both keyword lists, so it only passes SQL that the confirmation
            ' path would not handle.
            If ComprobarPalabrASClaveSQL(TxtSql.Value.ToLower.Trim, NoUsar, PalabraProblema) Then
                DivResultados.InnerText = "Esta SQL no puede ejecutarse. No está permitido ejecutar consultas con " & PalabraProblema
                Exit Sub
            End If

            If ComprobarPalabrASClaveSQL(TxtSql.Value.ToLower.Trim, CuidadoCon, PalabraProblema) Then
                DivResultados.InnerText = "Esta SQL no puede ejecutarse. No está permitido ejecutar consultas con " & PalabraProblema
                Exit Sub
            End If

            Dim Path As String

            Path = "./xls/WFSGExcel.aspx"

            pAux.pb_Com.CrearCredencial(Path, "")
            ' Hands the SQL to the export page through Session in encrypted form, keyed with the
            ' target page name, instead of through the URL.
            Session("TmpVSession") = cUtilCrypto.FastEncrypt(TxtSql.Value, "WFSGExcel.aspx", "")
            ' Loading the export page in the hidden iframe starts the download without leaving the
            ' console; with view state off, src is not carried into later renders.
            IfrDnx.Attributes("src") = Path
            IfrDnx.EnableViewState = False

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, pAux.pb_Com, "BT2Excel_Click", Me.Page, MyBody.ID)
        End Try
    End Sub

#End Region

#Region "  Control Eventos   "

    Protected Sub ButtonRet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRet.Click
        preventNewSession()
        ' Each click adds one; Page_Load uses the count to decide whether to reveal the console.
        pAux.PulsacionesRet += 1
    End Sub

    Protected Sub ButtonConfirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        preventNewSession()
        DivResultados.Controls.Clear()
        Dim confirmarque As Boolean = False
        If Not IsNull(TxtSql.Value) Then
            ' Hashing the current text again and comparing it with the stored hash means that only
            ' the exact SQL that was trial-run is executed. Any edit makes the check fail.
            If pAux.LastSQLHash = TxtSql.Value.GetHashCode.ToString Then
                confirmarque = True
                ' The second argument is False, so the changes are meant to persist, unlike the
                ' plain run in ComprobarYEjecutarSQL.
                EjecutarSQL(TxtSql.Value, False)
            End If
        End If
        If Not confirmarque Then
            DivResultados.InnerText = "Error: se ha modificado la sql verificada"
        End If
        ' Cleared in every case, so a failed or successful confirmation both end the pending
        ' state; MostrarAdicionalInfo then stops rebuilding the confirm buttons.
        pAux.LastSQLHash = String.Empty
        OkCancel.Controls.Clear()
        DesbloquearbotonesPrincipales()
    End Sub

    Protected Sub ButtonEject_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        preventNewSession()
        ComprobarYEjecutarSQL()
    End Sub

    ''' <summary>
    ''' Drops the pending trial run and returns the console to its editable state.
    ''' </summary>
    Protected Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        preventNewSession()
        pAux.LastSQLHash = String.Empty
        OkCancel.Controls.Clear()
        DesbloquearbotonesPrincipales()
        DivResultados.Controls.Clear()
    End Sub

    Protected Sub DesbloquearbotonesPrincipales()

        BtEject.Style("display") = "inline"
        BtEject.OnClientClick = ""
        BtEject.Enabled = True

        BtBorrar.Style("display") = "inline"
        BtBorrar.Attributes("onclick") = SCRIPTBORRAR
        BtBorrar.Attributes.Remove("disabled")

        TxtSql.Attributes.Remove("readonly")

    End Sub

    Protected Sub BloquearbotonesPrincipales()

        BtEject.Style("display") = "none"
        ' Besides hiding and disabling the button, the client script blocks a second submit if the
        ' button is somehow shown.
        BtEject.OnClientClick = "this.disabled=true;" ' readonly
        BtEject.Enabled = False

        BtBorrar.Style("display") = "none"
        BtBorrar.Attributes.Remove("onclick")
        BtBorrar.Attributes("disabled") = CStr(True)

        ' Read-only keeps the verified SQL from being edited in the browser while confirmation is
        ' pending; ButtonConfirmar_Click still checks the hash.
        TxtSql.Attributes("readonly") = "true"

    End Sub

#End Region

#Region "  SQL   "

    Protected Sub EjecutarSQL(ByVal Sql As String, ByVal ForzarRollback As Boolean)
        Try
            Dim sel As New cSelectDataset_
            ' True for plain queries, False only after confirmation, so the caller decides whether
            ' cSelectDataset_ keeps the changes.
            sel.ForzarRollback = ForzarRollback
            sel.OpenDataset(pAux.pb_Com.BaseDatos, Sql, -1)

            DivResultados.Controls.Clear()

            ' When there are no result sets, a success message is shown instead of empty tables.
            If sel.ContieneAlgunResultado() Then
                CrearGrupoDeTablasDeResultados(sel)
            Else
                DivResultados.InnerText = "La consulta se ha ejecutado correctamente. No hay resultados que mostrar"
            End If
            sel.Close()
        Catch ex As Exception
            ' Database errors appear as plain text in the results area rather than propagating.
            DivResultados.InnerText = ex.Message
        End Try
    End Sub

    Protected Sub ProbarSQLAntesDeEjecutar(ByVal Sql As String)
        Try
            ' NRegistros is the affected-row count used in the prompt below.
            Dim NRegistros As Integer = pAux.pb_Com.BaseDatos.EjecutarComando(Sql, -1, True)
            ' A negative count is shown as zero, so -1 appears as "Modificará 0 Registros".
            DivResultados.InnerText = "La consulta Modificará " & IIf(NRegistros < 0, 0, NRegistros) & " Registros " & vbNewLine & "¿Está seguro de querer ejecutar el script? "
            ' Stores the hash of the exact text that was tested; ButtonConfirmar_Click compares
            ' against it.
            pAux.LastSQLHash = Sql.GetHashCode.ToString
            CrearBotonesDeConfirmarCancelar()
            BloquearbotonesPrincipales()
        Catch ex As Exception
            DivResultados.InnerText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Recreated on every render while confirmation is pending, because dynamic buttons must exist
    ''' again for their click events to fire.
    ''' </summary>
    Protected Sub CrearBotonesDeConfirmarCancelar()
        OkCancel.Controls.Clear()

        Dim btConf As New WebControls.Button
        btConf.Text = "Confimar"
        btConf.CssClass = " btn btn-default PWButton "
        AddHandler btConf.Click, AddressOf ButtonConfirmar_Click
        btConf.Style("padding-left") = "10px"
        btConf.Style("margin-left") = "10px"
        btConf.Style("height") = "25px"
        btConf.Style("background") = "#CC0000"

        OkCancel.Controls.Add(btConf)

        Dim btCanc As New WebControls.Button
        btCanc.Text = "Cancelar"
        btCanc.CssClass = " btn btn-default PWButton "
        AddHandler btCanc.Click, AddressOf ButtonCancel_Click
        btCanc.Style("padding-left") = "10px"
        btCanc.Style("margin-left") = "10px"
        btCanc.Style("height") = "25px"

        OkCancel.Controls.Add(btCanc)

    End Sub

    ''' <summary>
    ''' Routes SQL by keyword: a NoUsar word means refusal, a CuidadoCon word means a trial run with
    ''' confirmation, and anything else runs with ForzarRollback set to True.
    ''' </summary>
    Protected Sub ComprobarYEjecutarSQL()
        DivResultados.InnerText = String.Empty
        DivResultados.Controls.Clear()
        Dim vSql As String = TxtSql.Value
        ' Nothing is done when IsNull reports the text.
        If IsNull(vSql) Then

        Else
            Try
                Dim PalabraProblema As String = ""
                If ComprobarPalabrASClaveSQL(vSql.ToLower.Trim, NoUsar, PalabraProblema) Then
                    DivResultados.InnerText = "Esta SQL no puede ejecutarse. No está permitido ejecutar consultas con " & PalabraProblema
                    Exit Sub
                End If

                ' PalabraProblema is filled here, but this path only uses the result to pick the
                ' trial run.
                If ComprobarPalabrASClaveSQL(vSql.ToLower.Trim, CuidadoCon, PalabraProblema) Then
                    ProbarSQLAntesDeEjecutar(vSql)
                Else
                    EjecutarSQL(vSql, True)
                End If

            Catch ex As Exception
                DivResultados.InnerText = ex.Message
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Collects every table's row count first, so each result group can show the full tab strip
    ''' with counts.
    ''' </summary>
    Protected Sub CrearGrupoDeTablasDeResultados(ByRef sel As cSelectDataset_)
        If sel.Dataset Is Nothing Then Exit Sub

        Dim FilasPorTabla As New ArrayList
        For Each DtB As DataTable In sel.Dataset.Tables
            FilasPorTabla.Add(DtB.Rows.Count)
        Next

        Dim i As Integer = 0
        For Each DtB As DataTable In sel.Dataset.Tables
            i += 1
            CrearTablaDeResultados(DtB, DivResultados, i, FilasPorTabla)
        Next

    End Sub

    ''' <summary>
    ''' Builds one result group. N is the table's 1-based position and Resumen holds the row counts
    ''' of all tables. Only group 1 starts visible.
    ''' </summary>
    Protected Sub CrearTablaDeResultados(ByRef DT As DataTable, ByVal ControlContenedor As Control, ByVal N As Integer, ByVal Resumen As ArrayList)
        Dim Div1 As New HtmlControls.HtmlGenericControl("div")
        Div1.ID = "GrupoResultados" & N.ToString
        If N > 1 Then
            Div1.Style("display") = "none"
        End If

        ' The tab strip appears only when there are several result sets. Each group repeats the
        ' whole strip, with its own tab marked active.
        If Resumen.Count > 1 Then
            Dim DivSup As New HtmlControls.HtmlGenericControl("div")
            Div1.Controls.Add(DivSup)
            Dim DivSup_pila As New HtmlControls.HtmlGenericControl("ul")
            DivSup.Controls.Add(DivSup_pila)

            DivSup.Attributes("class") = " PWformulario_menu "
            DivSup_pila.Attributes("class") = " nav nav-tabs "

            For i As Integer = 1 To Resumen.Count

                Dim li As New HtmlControls.HtmlGenericControl("li")

                li.InnerText = "Result." & i.ToString & " (" & Resumen.Item(i - 1).ToString & ")"

                DivSup_pila.Controls.Add(li)

                If N = i Then
                    li.Attributes("class") = " active PWformulario_menu_btn_pushed "
                Else

                    Dim ScriptMostrarGrupo As String = ""

                    ' The tab's onclick shows its group and hides the rest. With three tables,
                    ' clicking tab 2 sets GrupoResultados1 to none, 2 to block and 3 to none.
                    For j As Integer = 1 To Resumen.Count
                        ScriptMostrarGrupo &= " document.getElementById('GrupoResultados" & j.ToString & "').style.display="
                        If j = i Then
                            ScriptMostrarGrupo &= "'block'; "
                        Else
                            ScriptMostrarGrupo &= "'none'; "
                        End If
                    Next

                    li.Attributes("onclick") = ScriptMostrarGrupo

                    li.Attributes("class") = " PWformulario_menu_btn "

                End If

            Next

        End If

        ' An empty table shows "Sin Resultados" instead of a grid with only a header.
        If DT.Rows.Count > 0 Then

            Dim table As New HtmlControls.HtmlTable

            table.Style("width") = "100%"
            table.CellPadding = 0
            table.CellSpacing = 0

            Dim r As New HtmlControls.HtmlTableRow

            r.Attributes("class") = " PWTableHeader "

            Dim c As DataColumn
            For Each c In DT.Columns
                r.Cells.Add(cUtilMisc.NewHtmlCell(c.ColumnName, "", " PWTableCellHeader ", "td"))
            Next
            table.Rows.Add(r)

            Dim par As Boolean = False

            Dim row As DataRow
            For Each row In DT.Rows
                r = New HtmlControls.HtmlTableRow
                ' par starts False, so the first data row gets PWTableRow2 and the classes then
                ' alternate.
                r.Attributes("class") = CStr(IIf(par, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 "))
                For Each c In DT.Columns
                    r.Cells.Add(cUtilMisc.NewHtmlCell(row(c.ColumnName).ToString, "", " PWTableCell ", "td"))
                Next
                table.Rows.Add(r)
                par = Not par
            Next

            Div1.Controls.Add(table)
        Else
            Dim Div2 As New HtmlControls.HtmlGenericControl("div")
            Div2.Style("clear") = "both"
            Div2.Controls.Add(New LiteralControl("Sin Resultados"))
            Div1.Controls.Add(Div2)
        End If
        ControlContenedor.Controls.Add(Div1)
    End Sub


    ''' <summary>
    ''' Returns True at the first list word found as a whole word and puts that word in
    ''' PalabraProblema. The order of the list decides which word is reported.
    ''' </summary>
    Private Function ComprobarPalabrASClaveSQL(ByVal SQLstring As String, ByVal ArrPalabras As String(), ByRef PalabraProblema As String) As Boolean
        For i As Integer = 0 To ArrPalabras.Length - 1
            If ComprobarPalabrAClaveSQL(SQLstring, ArrPalabras(i)) Then
                PalabraProblema = ArrPalabras(i)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks for Palabra as a whole word in an already lower-cased string. An occurrence flanked by
    ''' identifier characters is skipped, and the search continues after it by recursion.
    ''' </summary>
    Private Function ComprobarPalabrAClaveSQL(ByVal SQLstring As String, ByVal Palabra As String) As Boolean
        ' Covers SQL that is exactly the keyword, such as "drop".
        If SQLstring.Trim = Palabra Then Return True

        Dim Pos As Integer = SQLstring.IndexOf(Palabra)
        If Pos < 0 Then Return False


        Dim AntesDe As String = "?"
        Dim DespuesDe As String = "?"

        ' "?" is not in Caracteres, so at the start or end of the string that side counts as a
        ' word boundary.
        If Not SQLstring.StartsWith(Palabra) Then AntesDe = SQLstring.Substring(Pos - 1, 1)
        If Pos + Palabra.Length < SQLstring.Length Then DespuesDe = SQLstring.Substring(Pos + Palabra.Length, 1)

        ' If neither neighbour is an identifier character, the word is matched. For "delete from
        ' t", the "?" before and the space after give True.
        If Not (Caracteres.Contains(AntesDe) Or Caracteres.Contains(DespuesDe)) Then Return True

        ' Continues past a non-matching occurrence. For "select * from updated", "update" is
        ' followed by "d", so the search repeats on "d", finds nothing and returns False.
        Dim SQLstringAux As String = SQLstring.Substring(Pos + Palabra.Length)

        Return ComprobarPalabrAClaveSQL(SQLstringAux, Palabra)

    End Function


    ''' <summary>
    ''' Marked Serializable because it is kept in Session between requests, together with the
    ''' inherited page state.
    ''' </summary>
    <Serializable()> _
    Protected Class cWFSelectorGeneralAux_
        Inherits cAuxPage_

        ''' <summary>
        ''' Counts ButtonRet clicks since the last fresh GET.
        ''' </summary>
        Public PulsacionesRet As Integer = 0
        ''' <summary>
        ''' The hash of SQL that was trial-run and awaits confirmation; MostrarAdicionalInfo treats
        ''' it as pending unless IsNull reports it.
        ''' </summary>
        Public LastSQLHash As String = String.Empty

    End Class

#End Region

End Class
