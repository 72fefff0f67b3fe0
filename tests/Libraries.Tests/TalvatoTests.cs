using System;
using System.Collections;
using System.Collections.Specialized;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using GarsaVik.DataProvider.Data;
using Talvato;
using Talvato.GridCtrl;
using Talvato.SourceFiles;
using TalveRa.DataStructures;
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

    // The value cell's control of a row once the grid has drawn it.
    static Control CellControl(Form form, int row, Func<CCell, Control> ctrl)
    {
        CGridControl grid = (CGridControl)form.Controls["cGridControl"];
        return Until(() => (Control)form.Invoke((Func<Control>)(() => grid.GetRowCount() > row ? ctrl(grid.GetCell(row, 1)) : null)));
    }

    static void Click(Form form, string button)
    {
        form.BeginInvoke((MethodInvoker)(() => ((Button)form.Controls[button]).PerformClick()));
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
        Assert.Contains("Title", box.Controls.Cast<Control>().Select(c => c.Text).Concat(new[] { box.Text }).Aggregate((a, b) => a + b) + GetMessage(box));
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

    // MessageBoxForm keeps its text in a field, not in a control.
    static string GetMessage(Form box)
    {
        var field = box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
        return field == null ? "" : (string)field.GetValue(box);
    }
}
