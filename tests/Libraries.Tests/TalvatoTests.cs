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
        return new MetadataDataObject(data, id);
    }

    static T Until<T>(Func<T> get) where T : class
    {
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
        return Until(() => (Control)form.Invoke((Func<Control>)(() => grid.GetRowCount() > row ? ctrl(grid.GetCell(row, col)) : null)));
    }

    // Clicks once the dialog is no longer busy: a click while it shows the wait cursor is ignored.
    static void Click(Form form, string button)
    {
        Click(form, form.Controls.Find(button, true)[0]);
    }

    static void Click(Form form, Control button)
    {
        Until(() => (string)form.Invoke((Func<string>)(() => form.Cursor == Cursors.WaitCursor ? null : "")));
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
        MetadataDataObject[] cats = { Category(1, "Document", text, number), Category(2, "Review", flag, colour) };

        CTalvato talvato = new CTalvato(null, (int)ConflictType.CONFLICT_METADATA, ref cContext, ref ctx);
        int ret = 0;
        Thread host = new Thread(() => ret = talvato.SetCategoryConflictData(ref cats));
        host.Start();

        Form form = OpenForm("MetadataConflictForm");
        TextBox title = (TextBox)CellControl(form, 1, c => c.TextCtrl);
        // A required value left empty keeps the first page and says so.
        Click(form, "m_btnNext");
        Form box = OpenForm("MessageBoxForm");
        Assert.Equal("Enter a valid value for: Title", GetMessage(box));
        box.Invoke((MethodInvoker)box.Close);

        form.Invoke((MethodInvoker)(() => { title.Text = "Plan"; ((CustomTextBox)CellControl(form, 2, c => c.CustTextCtrl)).Text = "12"; }));
        Click(form, "m_btnNext");
        ComboBox approved = (ComboBox)CellControl(form, 1, c => c.ComboCtrl != null && c.ComboCtrl.Items.Contains("True") ? c.ComboCtrl : null);
        form.Invoke((MethodInvoker)(() =>
        {
            approved.SelectedItem = "True";
            ((ComboBox)CellControl(form, 2, c => c.ComboCtrl)).SelectedItem = "green";
            Assert.Equal("&Finish", form.Controls["m_btnNext"].Text);
        }));
        Click(form, "m_btnNext");
        Assert.True(host.Join(30000));

        Assert.Equal(25000, ret);
        Assert.Equal("Plan", text.getAttributeValue());
        Assert.Equal(12, number.getAttributeValue());
        Assert.Equal(true, flag.getAttributeValue());
        Assert.Equal("green", colour.getAttributeValue());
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
                Assert.Equal("&Finish", form.Controls["m_btnNext"].Text);
                customer.Text = "Fabrikam";
                amount.Text = "1250";
            }));
            Click(form, "m_btnNext");
            Assert.True(host.Join(30000));
            Assert.Equal(25000, ret);

            XmlDocument data = new XmlDocument();
            data.Load(content);
            string invoice = data.SelectSingleNode("//item[@name='Invoices']/item[@name='invoice.doc']/refs[@n='CATEGORIES']/@ids").Value.Split(' ')[0];
            Assert.Equal("1250", data.SelectSingleNode("//item[@id='" + invoice + "']/custom/v[@n='Amount']").InnerText);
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
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "content.xml"), content);
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        cContext = new CContext();
        cContext.SRVURL = "http://127.0.0.1";
        cContext.PORT = port.ToString();
        cContext.SRVDIR = cContext.REMOVEWSPATH;
        return ContentServer.Program.Start(content, port);
    }

    static WorkflowAtrributeDataObject UserParameter(string name)
    {
        HybridDictionary data = new HybridDictionary();
        data.Add(Attributes.WORKFLOW_PARAMETER_NAME, name);
        data.Add(Attributes.WORKFLOW_PARAMETER_VALIDATOR_NAME, "UserValidator");
        data.Add(Attributes.WORKFLOW_PARAMETER_REQUIRED, true);
        data.Add(Attributes.WORKFLOW_PARAMETER_PROMPTED, true);
        return new WorkflowAtrributeDataObject(data, 450);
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
            data.Add(WorkflowDataObject.ATTRIBUTES, new ArrayList { UserParameter("Approver"), UserParameter("Deputy") });
            WorkflowDataObject workflow = new WorkflowDataObject(data, 450);

            CTalvato talvato = new CTalvato(null, (int)ConflictType.CONFLICT_WORKFLOW, ref cContext, ref ctx);
            int ret = 0;
            Thread host = new Thread(() => ret = talvato.SetWorkFlowConflictData(ref workflow));
            host.Start();

            Form form = OpenForm("WorkflowConflictForm");
            Click(form, CellControl(form, 2, c => c.ButtonCtrl, 2));
            Form picker = OpenForm("SelectUsers");
            picker.Invoke((MethodInvoker)(() => picker.Controls.Find("UserName", true)[0].Text = "b*"));
            Click(picker, "Search");
            CellControl(picker, 1, c => c.RadioButtonCtrl, 0);
            Click(picker, "OK");
            TextBox deputy = (TextBox)CellControl(form, 2, c => c.TextCtrl != null && c.TextCtrl.Text == "bwong" ? c.TextCtrl : null);
            Assert.Equal("", (string)form.Invoke((Func<string>)(() => ((TextBox)CellControl(form, 1, c => c.TextCtrl)).Text)));

            Click(form, "cancel");
            Assert.True(host.Join(30000));
            Assert.Equal(25002, ret);
        }
        finally
        {
            server.Stop();
            File.Delete(content);
        }
    }

    [Fact]
    public void GridKeepsACellForEveryRowAndColumnAndMergesHeaderColumns()
    {
        CGridControl grid = new CGridControl();
        grid.AddRow();
        for (int c = 0; c < 3; c++)
            grid.AddColumn();
        grid.AddRow();

        CCell cell = grid.GetCell(1, 2);
        Assert.Same(grid.GetRowList()[1], cell.m_objRow);
        Assert.Same(grid.GetCell(0, 2).m_objCol, cell.m_objCol);
        Assert.Throws<GridException>(() => grid.GetCell(2, 0));

        grid.SetFixedRow(1);
        grid.MergeColumns(2, 3);
        Assert.True(grid.GetCell(0, 0).m_objRow.Header);
        Assert.False(cell.m_objRow.Header);
        int all = (int)CCell.GRIDSTYLE.GRIDLINE_ALL;
        Assert.Equal(all & ~(int)CCell.GRIDSTYLE.GRIDLINE_RIGHT, grid.GetCell(0, 1).GridLineStyle);
        Assert.Equal(all & ~(int)CCell.GRIDSTYLE.GRIDLINE_LEFT, grid.GetCell(0, 2).GridLineStyle);
        Assert.Equal(all, cell.GridLineStyle);
        Assert.Throws<GridException>(() => grid.MergeColumns(2, 4));

        grid.Initialize();
        Assert.Equal(0, grid.GetRowCount());
    }

    static void Pump()
    {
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
        grid.GetCell(0, 2).m_objCol.Virtual = true;
        grid.SetFixedRow(1);
        grid.AdjustScrollbars();
        form.Show();
        Pump();

        // The button column keeps its width, the others share the rest beside the scrollbar.
        CColumn first = grid.GetCell(0, 0).m_objCol;
        Assert.Equal(95, grid.GetCell(0, 2).m_objCol.Size);
        Assert.Equal(first.Size, grid.GetCell(0, 1).m_objCol.Size);
        Assert.True(2 * first.Size + 95 < 300);
        Assert.Equal(first.Size - 20, grid.GetCell(1, 0).CalcWidth);

        grid.GetCell(1, 1).CustTextCtrl.Text = "3000000000";
        grid.GetCell(2, 1).CustTextCtrl.Text = "3000000000";
        grid.GetCell(3, 1).TextCtrl.Text = "  ";
        Assert.False(grid.GetCell(1, 1).ValidateCellValue());
        Assert.True(grid.GetCell(2, 1).ValidateCellValue());
        Assert.False(grid.GetCell(3, 1).ValidateCellValue());

        // 100 pixels hold the header and three rows; the last row comes into view, the first goes.
        Assert.Null(grid.GetCell(9, 0).LabelCtrl);
        grid.EnsureVisible(grid.GetCell(9, 0));
        Pump();
        Assert.True(grid.GetCell(9, 0).LabelCtrl.Visible);
        Assert.False(grid.GetCell(1, 0).LabelCtrl.Visible);
        Assert.True(grid.GetCell(0, 0).LabelCtrl.Visible);
        form.Close();
    }

    // MessageBoxForm keeps its text in a field, not in a control.
    static string GetMessage(Form box)
    {
        var field = box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
        return field == null ? "" : (string)field.GetValue(box);
    }
}
