using System;
using System.Linq;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.AccountTransactions;
using GALRIRIX.Economic.Objects.Massa;
using Xunit;

/// <summary>
/// Estate items and incomes edited through the import preview's editor panels, as the program's
/// panels (104) use them: they supply the lists, the panel loads an item and saves it back.
/// </summary>
public class EditorPanelTests
{
    class CaseGroups : UCMassaObject
    {
        internal static readonly UIParameter Buildings = new UIParameter("Здания") { Id = Guid.NewGuid() };
        internal static readonly UIParameter Transport = new UIParameter("Транспортные средства") { Id = Guid.NewGuid() };
        internal static readonly UIParameter Cars = new UIParameter("Легковые") { Obj = (short)3 };

        protected override object[] GetGroups() => new object[] { Buildings, Transport };

        protected override object[] GetSubGroups(object selected_group) =>
            selected_group == Transport ? new object[] { Cars } : new object[0];
    }

    class CaseAccounts : UCIncome
    {
        internal static readonly UIParameter Main = new UIParameter("Основной счет") { Id = Guid.NewGuid() };
        internal static readonly UIParameter Special = new UIParameter("Специальный счет") { Id = Guid.NewGuid() };

        public override UIParameter[] GetAccounts() => new[] { Main, Special };
    }

    static T Shown<T>(T panel) where T : Control
    {
        var form = new Form();
        form.Controls.Add(panel);
        form.Show();
        return panel;
    }

    [Fact]
    public void EstateObjectKeepsItsGroupFoundByIdAndTakesASubgroupOfIt()
    {
        var panel = Shown(new CaseGroups());
        // the item read from the file names its group by another instance with the same id
        var item = new MassaObject { Number = 7, Name = "Автомобиль", Group = new UIParameter("     Транспортные средства") { Id = CaseGroups.Transport.Id }, SubGroup = new UIParameter("Легковые") };

        panel.DataLoad(item);
        var saved = new MassaObject();
        panel.DataSave(saved);

        Assert.Same(CaseGroups.Transport, saved.Group);
        Assert.Same(CaseGroups.Cars, saved.SubGroup);
        Assert.Equal(7, saved.Number);
        Assert.Equal("Автомобиль", saved.Name);
        panel.FindForm().Close();
    }

    [Fact]
    public void IncomeTakesTheCaseAccountOfTheSameNameAndKeepsAnUnknownOneOnTop()
    {
        var panel = Shown(new CaseAccounts());
        var income = new Income { Amount = -1500, DateDocument = new DateTime(2023, 5, 2), DateTransaction = new DateTime(2023, 5, 3), Account = new UIParameter("Основной счет") };

        panel.DataLoad(income);

        // the loaded item now holds the case's account, and saving keeps it with the amount unsigned
        Assert.Same(CaseAccounts.Main, income.Account);
        var saved = new Income();
        panel.DataSave(saved);
        Assert.Same(CaseAccounts.Main, saved.Account);
        Assert.Equal(1500, saved.Amount);

        var foreign = new UIParameter("Счет в другом банке") { Id = Guid.NewGuid() };
        panel.DataLoad(new Income { Account = foreign });
        var combo = panel.Controls.OfType<ComboBox>().Single();
        Assert.Equal(new object[] { foreign, CaseAccounts.Main, CaseAccounts.Special }, combo.Items.Cast<object>().ToArray());
        panel.FindForm().Close();
    }
}
