/*
 * Drives the Talvato conflict dialogs the way a host does. A background host thread calls a
 * CTalvato method that blocks while its dialog is open. Meanwhile, the test thread finds the form
 * in Application.OpenForms, fills cells and clicks through Invoke or BeginInvoke, then joins the
 * host and checks its return code and the values written back. Until, OpenForm, CellControl and
 * Click supply the polling, thread marshalling and busy-cursor wait this needs. Three tests start
 * the content server on a data copy through StartServer. Others test CGridControl's cells, header
 * merging, widths, validation and scrolling, and CWaitThread, directly.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using GarsaVik.DataProvider.Data;
using GarsaVik.WSOperationMgr;
using Talvato;
using Talvato.GridCtrl;
using Talvato.SourceFiles;
using TalveRa.DataStructures;
using TalveRa.Define;
using Xunit;

// The Talvato dialogs, opened as the host opens them (CTalvato) and driven from the test thread,
// and the rules of the grid they are built on. Run under Xvfb.
public class TalvatoTests
{
    /// <summary>
    /// Builds a prompted attribute with the given name (also used as its display name), type and
    /// required flag. The dialog shows only prompted attributes as rows.
    /// </summary>
    static AttributeDataObject Attr(string name, int type, bool required)
    {
        AttributeDataObject a = AttributeDataObject.newAttribute();
        a.setAttributeName(name);
        a.setAttributeDisplayName(name);
        a.setAttributeType(type);
        a.setEffectivePrompt(true);
        a.setEffectiveRequired(required);
        return a;
    }

    static MetadataDataObject Category(long id, string name, params AttributeDataObject[] attrs)
    {
        HybridDictionary data = new HybridDictionary();
        data.Add(MetadataDataObject.ID, id);
        data.Add(MetadataDataObject.NAME, name);
        data.Add(MetadataDataObject.ATTRIBUTES, new ArrayList(attrs));
        // The id is both stored under ID and passed to the constructor.
        return new MetadataDataObject(data, id);
    }

    static T Until<T>(Func<T> get) where T : class
    {
        // Up to 300 tries 100 ms apart, about 30 seconds. null means "not yet", which is why T
        // must be a class. A TimeoutException named after T ends the wait.
        for (int i = 0; i < 300; i++)
        {
            T t = get();
            if (t != null)
                return t;
            Thread.Sleep(100);
        }
        throw new TimeoutException(typeof(T).Name);
    }

    static Form OpenForm(string typeName)
    {
        // The dialog's thread changes the list while it is read: a failed read is retried.
        return Until(() => { try { return Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == typeName && f.Visible); } catch (InvalidOperationException) { return null; } });
    }

    // A cell's control (of the value column unless said) once the grid has drawn it.
    static Control CellControl(Form form, int row, Func<CCell, Control> ctrl, int col = 1)
    {
        CGridControl grid = (CGridControl)form.Controls["cGridControl"];
        // Runs on the form's UI thread, because controls belong to it. Until retries while the row
        // does not exist yet or the chosen control is still null.
        return Until(() => (Control)form.Invoke((Func<Control>)(() => grid.GetRowCount() > row ? ctrl(grid.GetCell(row, col)) : null)));
    }

    // Clicks once the dialog is no longer busy: a click while it shows the wait cursor is ignored.
    static void Click(Form form, string button)
    {
        // Searches nested controls too, and uses the first match.
        Click(form, form.Controls.Find(button, true)[0]);
    }

    static void Click(Form form, Control button)
    {
        // "" is just a non-null "ready" value for Until while the cursor is not the wait cursor.
        Until(() => (string)form.Invoke((Func<string>)(() => form.Cursor == Cursors.WaitCursor ? null : "")));
        // BeginInvoke rather than Invoke: a click that opens a modal box would otherwise block the
        // test thread until that box closed.
        form.BeginInvoke((MethodInvoker)(() => ((Button)button).PerformClick()));
    }

    [Fact]
    public void MetadataDialogTakesValuesOverTwoPagesAndFinishes()
    {
        CContext cContext = new CContext();
        SessionCtx ctx = new SessionCtx();
        ctx.OPERATION = OPERATIONS.COPY.ToString();
        ctx.DSTUIPATH = "/Projects/plan.doc";
        AttributeDataObject text = Attr("Title", 2, true), number = Attr("Pages", 4, true);
        AttributeDataObject flag = Attr("Approved", 5, true), colour = Attr("Colour", 2, false);
        colour.setEnumerated(true);
        colour.setAttributeEnumeration(new string[] { "red", "green" });
        // A date with no value shows and keeps the default it inherits.
        AttributeDataObject due = Attr("Due", 1, false);
        due.setAttributeEffectiveDefault(new DateTime(2020, 3, 4));
        MetadataDataObject[] cats = { Category(1, "Document", text, number), Category(2, "Review", flag, colour, due) };

        // No parent window. The constructor does not open the dialog; SetCategoryConflictData on
        // the host thread does, and returns only when the dialog closes.
        CTalvato talvato = new CTalvato(null, (int)ConflictType.CONFLICT_METADATA, ref cContext, ref ctx);
        int ret = 0;
        Thread host = new Thread(() => ret = talvato.SetCategoryConflictData(ref cats));
        host.Start();

        Form form = OpenForm("MetadataConflictForm");
        // Row 0 is the header, so the first attribute, Title, is in row 1 of the value column.
        TextBox title = (TextBox)CellControl(form, 1, c => c.TextCtrl);
        // A required value left empty keeps the first page and says so.
        Click(form, "m_btnNext");
        Form box = OpenForm("MessageBoxForm");
        Assert.Equal("Enter a valid value for: Title", GetMessage(box));
        // The message box must be closed on its own thread before the metadata form takes input
        // again.
        box.Invoke((MethodInvoker)box.Close);

        // 12 goes into the custom text box of the second row, Pages, and comes back below as the
        // integer 12.
        form.Invoke((MethodInvoker)(() => { title.Text = "Plan"; ((CustomTextBox)CellControl(form, 2, c => c.CustTextCtrl)).Text = "12"; }));
        Click(form, "m_btnNext");
        // Waits for a combo whose items include "True". That can only be the second page's first
        // row, so it also confirms the page changed.
        ComboBox approved = (ComboBox)CellControl(form, 1, c => c.ComboCtrl != null && c.ComboCtrl.Items.Contains("True") ? c.ComboCtrl : null);
        form.Invoke((MethodInvoker)(() =>
        {
            approved.SelectedItem = "True";
            ((ComboBox)CellControl(form, 2, c => c.ComboCtrl)).SelectedItem = "green";
            // "&" marks the mnemonic letter. On the last page the Next button reads Finish.
            Assert.Equal("&Finish", form.Controls["m_btnNext"].Text);
        }));
        Click(form, "m_btnNext");
        Assert.True(host.Join(30000));

        Assert.Equal(25000, ret);
        Assert.Equal("Plan", text.getAttributeValue());
        Assert.Equal(12, number.getAttributeValue());
        Assert.Equal(true, flag.getAttributeValue());
        Assert.Equal("green", colour.getAttributeValue());
        // Due was never edited and keeps its inherited default.
        Assert.Equal(new DateTime(2020, 3, 4), due.getAttributeValue());
    }

    // The host's calls return: for a conflict type that opens no dialog, and when the dialog fails
    // while the host waits for it.
    [Fact]
    public void HostCallsReturnForAnUnknownConflictTypeAndAFailedDialog()
    {
        CContext cContext = new CContext();
        SessionCtx ctx = new SessionCtx();
        ctx.OPERATION = OPERATIONS.COPY.ToString();
        ctx.DSTUIPATH = "/Projects/plan.doc";
        MetadataDataObject[] cats = { Category(1, "Document", Attr("Title", 2, true)) };
        int ret = 0;
        // 2 is passed as a plain int. No dialog opens for it, and the host still returns 25000.
        CTalvato none = new CTalvato(null, 2, ref cContext, ref ctx);
        // Background threads keep a host that never returns from holding the test process open.
        Thread host = new Thread(() => ret = none.SetCategoryConflictData(ref cats)) { IsBackground = true };
        host.Start();
        Assert.True(host.Join(30000));
        Assert.Equal(25000, ret);

        CTalvato talvato = new CTalvato(null, (int)ConflictType.CONFLICT_METADATA, ref cContext, ref ctx);
        host = new Thread(() => ret = talvato.SetCategoryConflictData(ref cats)) { IsBackground = true };
        host.Start();
        Form form = OpenForm("MetadataConflictForm");
        CellControl(form, 1, c => c.TextCtrl);
        // An error in the dialog's message loop ends its ShowDialog.
        form.Invoke((MethodInvoker)(() =>
        {
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
            timer.Interval = 1;
            // An exception thrown from a WinForms timer on the dialog's thread reaches the
            // dialog's message loop.
            timer.Tick += (s, e) => { timer.Stop(); throw new InvalidOperationException("dialog failed"); };
            timer.Start();
        }));
        bool returned = host.Join(30000);
        // Disposed before asserting, so the failed form is gone even if an assertion fails.
        form.Dispose();
        Assert.True(returned);
        // The host call returns 25003 when the dialog ended in error.
        Assert.Equal(25003, ret);
    }

    [Fact]
    public void WaitBarStoppedBeforeItsThreadRunsEnds()
    {
        CWaitThread wait = new CWaitThread(new ProgressCtrl(), new System.Drawing.Size(570, 408));
        // Wait is cleared before the thread starts, so ThreadProc must end on its own without a
        // stop call.
        wait.Wait = false;
        Thread bar = new Thread(wait.ThreadProc) { IsBackground = true };
        bar.Start();
        Assert.True(bar.Join(30000));
    }

    [Fact]
    public void CopyLackingARequiredValueAsksForItsCategoryAndCopiesWithTheValue()
    {
        string content;
        CContext cContext;
        HttpListener server = StartServer(out content, out cContext);
        try
        {
            int ret = 0;
            // invoice.doc's Invoice category has no Amount, which /Invoices requires.
            Thread host = new Thread(() => ret = new WSFileOpsManager().Copy(ref cContext, "/Invoices/invoice.doc", "/Users/jdoe/invoice.doc"));
            host.Start();

            Form form = OpenForm("MetadataConflictForm");
            TextBox customer = (TextBox)CellControl(form, 1, c => c.TextCtrl);
            CustomTextBox amount = (CustomTextBox)CellControl(form, 2, c => c.CustTextCtrl);
            form.Invoke((MethodInvoker)(() =>
            {
                Assert.Equal("Invoice", form.Controls.Find("m_lblCatName", true)[0].Text);
                // Invoice is the only category to fill, so its single page already shows Finish.
                Assert.Equal("&Finish", form.Controls["m_btnNext"].Text);
                customer.Text = "Fabrikam";
                amount.Text = "1250";
            }));
            Click(form, "m_btnNext");
            Assert.True(host.Join(30000));
            Assert.Equal(25000, ret);

            XmlDocument data = new XmlDocument();
            data.Load(content);
            // Takes the first id in the copy's space-separated CATEGORIES refs and then checks
            // that category item's stored Amount.
            string invoice = data.SelectSingleNode("//item[@name='Invoices']/item[@name='invoice.doc']/refs[@n='CATEGORIES']/@ids").Value.Split(' ')[0];
            Assert.Equal("1250", data.SelectSingleNode("//item[@id='" + invoice + "']/custom/v[@n='Amount']").InnerText);
        }
        finally
        {
            // Stopped in finally so that a failed assertion does not leave the server or the data
            // copy behind.
            server.Stop();
            File.Delete(content);
        }
    }

    // The sign-in form: without a server it opens and navigates nowhere; made with the session
    // context it keeps the caller's cookie and signals the caller's event with the server's.
    [Fact]
    public void SignInFormOpensWithoutAServerAndSignalsTheSessionContextsEvent()
    {
        Exception error = null;
        Thread ui = new Thread(() =>
        {
            try
            {
                // Made without a session context, shown and closed on its own thread. Any
                // exception is kept and asserted as null afterwards.
                sso blank = new sso(false);
                blank.Show();
                blank.Close();
            }
            catch (Exception e) { error = e; }
        }) { IsBackground = true };
        ui.Start();
        Assert.True(ui.Join(30000));
        Assert.Null(error);

        string content;
        CContext cContext;
        HttpListener server = StartServer(out content, out cContext);
        try
        {
            ManualResetEvent signed = new ManualResetEvent(false);
            SessionCtx ctx = new SessionCtx();
            string cookie = "ODBSAMLToken1=earlier";
            sso form = null;
            ui = new Thread(() =>
            {
                try
                {
                    // cookie is passed by ref, yet the assertions below show that the caller's
                    // variable keeps its earlier value.
                    form = new sso(ref signed, ref cContext, ref ctx, ref cookie, false);
                    // Application.Run returns only once the form closes, so the ui.Join below
                    // shows that the form closed after signing in.
                    Application.Run(form);
                }
                catch (Exception e) { error = e; }
            }) { IsBackground = true };
            ui.Start();
            // The event passed in is signalled by the form. The wait gives up after 30 seconds.
            Assert.True(signed.WaitOne(30000));
            Assert.True(ui.Join(30000));
            Assert.Null(error);
            Assert.Equal("ODBSAMLToken1=earlier", cookie);
            // The server's cookie is kept in the form's m_sCookie, not written back to the
            // caller's variable.
            Assert.StartsWith("ODBSAMLToken1=", form.m_sCookie);
            Assert.NotEqual(cookie, form.m_sCookie);
        }
        finally
        {
            server.Stop();
            File.Delete(content);
        }
    }

    // The content-server stand-in on a copy of its sample data, and a context for it.
    static HttpListener StartServer(out string content, out CContext cContext)
    {
        content = Path.Combine(Path.GetTempPath(), "content-" + Guid.NewGuid().ToString("N") + ".xml");
        // The copy is made before the server starts, and the server is handed the copy, so the
        // sample data itself is not written to.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "content.xml"), content);
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        // The probe is released before the server binds the same port.
        probe.Stop();
        cContext = new CContext();
        cContext.SRVURL = "http://127.0.0.1";
        cContext.PORT = port.ToString();
        cContext.SRVDIR = cContext.REMOVEWSPATH;
        return ContentServer.Program.Start(content, port);
    }

    static WorkflowAttributeDataObject Parameter(string name, string validator = "UserValidator")
    {
        HybridDictionary data = new HybridDictionary();
        data.Add(Attributes.WORKFLOW_PARAMETER_NAME, name);
        data.Add(Attributes.WORKFLOW_PARAMETER_VALIDATOR_NAME, validator);
        data.Add(Attributes.WORKFLOW_PARAMETER_REQUIRED, true);
        data.Add(Attributes.WORKFLOW_PARAMETER_PROMPTED, true);
        // Required and prompted, with "UserValidator" unless another validator is given. 450 is
        // passed to the constructor as the object's id.
        return new WorkflowAttributeDataObject(data, 450);
    }

    [Fact]
    public void WorkflowDialogPutsThePickedUserInTheRowOfItsButtonOnly()
    {
        string content;
        CContext cContext;
        HttpListener server = StartServer(out content, out cContext);
        try
        {
            SessionCtx ctx = new SessionCtx();
            ctx.OPERATION = OPERATIONS.DELETE.ToString();
            ctx.SRCUIPATH = "/Approvals/contract.doc";
            HybridDictionary data = new HybridDictionary();
            data.Add(WorkflowDataObject.ATTRIBUTES, new ArrayList { Parameter("Approver"), Parameter("Deputy") });
            WorkflowDataObject workflow = new WorkflowDataObject(data, 450);

            CTalvato talvato = new CTalvato(null, (int)ConflictType.CONFLICT_WORKFLOW, ref cContext, ref ctx);
            int ret = 0;
            Thread host = new Thread(() => ret = talvato.SetWorkFlowConflictData(ref workflow));
            host.Start();

            Form form = OpenForm("WorkflowConflictForm");
            // Clicks the button in column 2 of row 2, the second parameter's row.
            Click(form, CellControl(form, 2, c => c.ButtonCtrl, 2));
            Form picker = OpenForm("SelectUsers");
            // "b*" is a wildcard name that narrows the picker's search.
            picker.Invoke((MethodInvoker)(() => picker.Controls.Find("UserName", true)[0].Text = "b*"));
            Click(picker, "Search");
            // Waits until the search results have drawn a radio button in row 1.
            CellControl(picker, 1, c => c.RadioButtonCtrl, 0);
            Click(picker, "OK");
            // Waits until the second row's text shows the picked user, then checks that the first
            // row stayed empty.
            TextBox deputy = (TextBox)CellControl(form, 2, c => c.TextCtrl != null && c.TextCtrl.Text == "bwong" ? c.TextCtrl : null);
            Assert.Equal("", (string)form.Invoke((Func<string>)(() => ((TextBox)CellControl(form, 1, c => c.TextCtrl)).Text)));

            Click(form, "cancel");
            Assert.True(host.Join(30000));
            // Cancel makes the host call return 25002.
            Assert.Equal(25002, ret);
        }
        finally
        {
            server.Stop();
            File.Delete(content);
        }
    }

    [Fact]
    public void WorkflowDialogShowsAnHoursValueItCannotReadAndDrawsItsRows()
    {
        CContext cContext = new CContext();
        SessionCtx ctx = new SessionCtx();
        ctx.OPERATION = OPERATIONS.DELETE.ToString();
        ctx.SRCUIPATH = "/Approvals/contract.doc";
        WorkflowAttributeDataObject reminder = Parameter("Reminder", "TimePeriodValidator");
        // A time period whose number part cannot be read. The dialog must report it in a message
        // box and still open.
        reminder.setAttributeValue("soon Days");
        HybridDictionary data = new HybridDictionary();
        data.Add(WorkflowDataObject.ATTRIBUTES, new ArrayList { Parameter("Approver"), reminder });
        WorkflowDataObject workflow = new WorkflowDataObject(data, 450);

        CTalvato talvato = new CTalvato(null, (int)ConflictType.CONFLICT_WORKFLOW, ref cContext, ref ctx);
        int ret = 0;
        Thread host = new Thread(() => ret = talvato.SetWorkFlowConflictData(ref workflow)) { IsBackground = true };
        host.Start();

        Form form = OpenForm("WorkflowConflictForm");
        Form box = OpenForm("MessageBoxForm");
        Assert.NotEqual("", GetMessage(box));
        box.Invoke((MethodInvoker)box.Close);
        CellControl(form, 1, c => c.TextCtrl);
        // After the box closes, the grid's rows are drawn and updates are no longer locked.
        Assert.False((bool)form.Invoke((Func<bool>)(() => ((CGridControl)form.Controls["cGridControl"]).LockUpdates)));

        Click(form, "cancel");
        Assert.True(host.Join(30000));
        Assert.Equal(25002, ret);
    }

    [Fact]
    public void GridKeepsACellForEveryRowAndColumnAndMergesHeaderColumns()
    {
        CGridControl grid = new CGridControl();
        // A row added before any column still gets a cell for every column added later.
        grid.AddRow();
        for (int c = 0; c < 3; c++)
            grid.AddColumn();
        grid.AddRow();

        CCell cell = grid.GetCell(1, 2);
        // A cell refers to the same row and column objects as the grid's lists and its
        // neighbouring cells.
        Assert.Same(grid.GetRowList()[1], cell.m_objRow);
        Assert.Same(grid.GetCell(0, 2).m_objCol, cell.m_objCol);
        // Only rows 0 and 1 exist, so row 2 throws GridException.
        Assert.Throws<GridException>(() => grid.GetCell(2, 0));

        grid.SetFixedRow(1);
        // Merging columns 2 and 3 changes the header cells at indices 1 and 2: the line between
        // them is removed.
        grid.MergeColumns(2, 3);
        Assert.True(grid.GetCell(0, 0).m_objRow.Header);
        Assert.False(cell.m_objRow.Header);
        int all = (int)CCell.GRIDSTYLE.GRIDLINE_ALL;
        Assert.Equal(all & ~(int)CCell.GRIDSTYLE.GRIDLINE_RIGHT, grid.GetCell(0, 1).GridLineStyle);
        Assert.Equal(all & ~(int)CCell.GRIDSTYLE.GRIDLINE_LEFT, grid.GetCell(0, 2).GridLineStyle);
        // Rows below the fixed header keep all their grid lines.
        Assert.Equal(all, cell.GridLineStyle);
        // Column 4 does not exist in a three-column grid, so the merge throws.
        Assert.Throws<GridException>(() => grid.MergeColumns(2, 4));

        grid.Initialize();
        // Initialize removes every row.
        Assert.Equal(0, grid.GetRowCount());
    }

    static void Pump()
    {
        // About 400 ms of message processing, so that layout and painting run between steps.
        for (int i = 0; i < 20; i++)
        {
            Application.DoEvents();
            Thread.Sleep(20);
        }
    }

    [Fact]
    public void GridSharesOutWidthsScrollsRowsIntoViewAndChecksCellValues()
    {
        Form form = new Form();
        form.ClientSize = new System.Drawing.Size(400, 200);
        CGridControl grid = new CGridControl();
        grid.Size = new System.Drawing.Size(300, 100);
        form.Controls.Add(grid);
        for (int r = 0; r < 10; r++)
            grid.AddRow();
        for (int c = 0; c < 3; c++)
            grid.AddColumn();
        for (int r = 0; r < 10; r++)
        {
            grid.GetCell(r, 0).CtrlType = CCell.CTRLTYPE.LABELCTRL;
            grid.GetCell(r, 0).Value = "row " + r;
        }
        grid.GetCell(1, 1).CtrlType = CCell.CTRLTYPE.EDITINTCTRL;
        grid.GetCell(2, 1).CtrlType = CCell.CTRLTYPE.EDITLONGCTRL;
        grid.GetCell(3, 1).CtrlType = CCell.CTRLTYPE.EDITSTRCTRL;
        // A virtual column keeps its width of 95.
        grid.GetCell(0, 2).m_objCol.Virtual = true;
        grid.SetFixedRow(1);
        grid.AdjustScrollbars();
        form.Show();
        Pump();

        // The button column keeps its width, the others share the rest beside the scrollbar.
        CColumn first = grid.GetCell(0, 0).m_objCol;
        // 95 is the fixed width of the virtual column.
        Assert.Equal(95, grid.GetCell(0, 2).m_objCol.Size);
        Assert.Equal(first.Size, grid.GetCell(0, 1).m_objCol.Size);
        // Two shared columns plus 95 are less than the 300-pixel grid, which leaves room for the
        // scrollbar.
        Assert.True(2 * first.Size + 95 < 300);
        // A label is 20 pixels narrower than its column.
        Assert.Equal(first.Size - 20, grid.GetCell(1, 0).CalcWidth);

        grid.GetCell(1, 1).CustTextCtrl.Text = "3000000000";
        grid.GetCell(2, 1).CustTextCtrl.Text = "3000000000";
        grid.GetCell(3, 1).TextCtrl.Text = "  ";
        // 3,000,000,000 is more than Int32.MaxValue (2,147,483,647), so the int cell rejects it
        // and the long cell accepts it.
        Assert.False(grid.GetCell(1, 1).ValidateCellValue());
        Assert.True(grid.GetCell(2, 1).ValidateCellValue());
        // A string cell that holds only spaces counts as empty and fails validation.
        Assert.False(grid.GetCell(3, 1).ValidateCellValue());

        // 100 pixels hold the header and three rows; the last row comes into view, the first goes.
        Assert.Null(grid.GetCell(9, 0).LabelCtrl);
        grid.EnsureVisible(grid.GetCell(9, 0));
        Pump();
        Assert.True(grid.GetCell(9, 0).LabelCtrl.Visible);
        Assert.False(grid.GetCell(1, 0).LabelCtrl.Visible);
        // Header row 0 is fixed, so it stays visible while rows 7 to 9 scroll into the three
        // visible slots.
        Assert.True(grid.GetCell(0, 0).LabelCtrl.Visible);
        form.Close();
    }

    [Fact]
    public void ListCellSelectsItsDefaultWhenItPrefixesTwoItems()
    {
        object selected = null;
        Thread ui = new Thread(() =>
        {
            Form form = new Form();
            CGridControl grid = new CGridControl();
            grid.Size = new System.Drawing.Size(300, 100);
            form.Controls.Add(grid);
            grid.AddRow();
            grid.AddColumn();
            CCell cell = grid.GetCell(0, 0);
            cell.CtrlType = CCell.CTRLTYPE.LISTCTRL;
            cell.Value = new ArrayList { "ab", "abc", "x" };
            cell.DefValue = "ab";
            form.Show();
            // Waits up to 500 × 20 ms, 10 seconds, for the list control to be created, processing
            // messages on this UI thread meanwhile.
            for (int i = 0; i < 500 && cell.ListCtrl == null; i++)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            selected = cell.ListCtrl.SelectedItem;
            form.Close();
        }) { IsBackground = true };
        ui.Start();
        Assert.True(ui.Join(30000));
        // "ab" is a prefix of both "ab" and "abc". The check accepts either one but not "x".
        Assert.StartsWith("ab", (string)selected);
    }

    // MessageBoxForm keeps its text in a field, not in a control.
    static string GetMessage(Form box)
    {
        // Reads the private field through reflection. If the field is not found, the result is "",
        // which fails the non-empty message check.
        var field = box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
        return field == null ? "" : (string)field.GetValue(box);
    }
}
