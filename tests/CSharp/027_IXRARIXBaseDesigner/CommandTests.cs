/*
 * Tests command handling in a BaseDesigner subclass. A registered two-step command is found by
 * name, shortcut and ID, and runs once both steps have passed. Starting a second command carries
 * over the first one's selection, and every default shortcut lookup finds itself. Undo points are
 * built from before-and-after snapshots in UndoRedoHelper and committed to an
 * UndoCommandController. Undo hands the old state to ApplyMemento, and a new commit after an undo
 * empties the redo side.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Commands;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.Project;
using Xunit;

namespace CYRINO.Tests.BaseDesigner
{
    /// <summary>
    /// xUnit runs the tests of one collection one after another, so these designer tests never
    /// overlap.
    /// </summary>
    [Collection("IXRARIX.BaseDesigner")]
    public class CommandTests
    {
        /// <summary>A two-step command as a host designer defines one.</summary>
        public class MoveCommand : BaseCommand
        {
            /// <summary>
            /// The counter is static, so it is shared by every MoveCommand in the test run.
            /// </summary>
            public static int Executed;
            public MoveCommand(IXRARIX.BaseDesigner.BaseDesigner designer) : base(designer)
            {
                _id = 7;
                _name = "move";
                _shortcutKey = "m";
                // Each step takes the command itself as its third argument.
                steps = new List<OperationStep> { new OperationStep("from", "Pick base point", this), new OperationStep("to", "Pick target", this) };
                currentStep = steps[0];
            }
            public override bool Execute()
            {
                Executed++;
                // Subscribers to OnCommandStatusChanged receive (Complete, "moved"), which the
                // first test collects as "Complete:moved".
                RaiseCommandStatusChanged(StatusTypes.Complete, "moved");
                return true;
            }
        }

        class Layout : IXRARIX.BaseDesigner.BaseDesigner
        {
            public Memento Applied;
            public Layout(Design d, Project p) : base("Layout", "", 44, d, p) { }
            /// <summary>
            /// The memento is only recorded, not applied, so a test can inspect the state that undo
            /// asked for.
            /// </summary>
            public override void ApplyMemento(Memento changeTo, Memento changeFrom) { Applied = changeTo; }
        }

        [Fact]
        public void CommandRunsItsStepsAndUndoRestoresEntities()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            var design = new Design("D", "", 4, project);
            var designer = new Layout(design, project);
            designer.CMDController.RegisterCMD(new MoveCommand(designer), CommandCategory.Modify, "move", null, true);
            // The command was registered as "move", so finding it by "MOVE" shows that name lookup
            // ignores case.
            Assert.IsType<MoveCommand>(designer.CMDController.GetCMDByName("MOVE"));
            // The key M finds the command whose shortcut is "m".
            Assert.Equal(7, designer.CMDController.GetCMDByShortCut(new KeyEventArgs(Keys.M)).ID);

            var cmd = (MoveCommand)designer.CMDController.GetCMDByID(7);
            var notes = new List<string>();
            cmd.OnCommandStatusChanged += (s, status, note) => notes.Add(status + ":" + note);
            designer.StartCommand(cmd);
            // Two advances walk through "from" and "to". After the second one, Execute has run
            // exactly once.
            cmd.NextOperationStep();
            cmd.NextOperationStep();
            Assert.Equal(1, MoveCommand.Executed);
            Assert.Contains("Complete:moved", notes);

            Polyline line = designer.EntManager.CreateLine(new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0) });
            // A snapshot is taken before the move and another after it, and the pair is committed
            // as one undo point.
            designer.UndoRedoHelper.CreateUndo(new Entity[] { line });
            line.Move(new Vector3(5, 0, 0));
            designer.UndoRedoHelper.CreateRedo(new Entity[] { line });
            designer.CommandUndoRedo = new UndoCommandController(designer, 10);
            designer.CommandUndoRedo.CommitUndoPoint("Move", designer.UndoRedoHelper);
            Assert.True(designer.CommandUndoRedo.CanUndo);
            // The wait is up to 50 × 100 ms until an undo_* file shows up in the designer data
            // path, then a further 200 ms before undoing.
            for (int i = 0; i < 50 && Directory.GetFiles(designer.DesignerDataPath, "undo_*").Length == 0; i++) Thread.Sleep(100);
            Thread.Sleep(200);
            designer.CommandUndoRedo.ApplyUndo();
            // The state handed to ApplyMemento has the line back at X = 0, its position before the
            // 5-unit move.
            Assert.Equal(0, ((Polyline)designer.Applied.Ents.Single()).Vertices[0].X);
            Assert.True(designer.CommandUndoRedo.CanRedo);
        }

        [Fact]
        public void StartingACommandCarriesOverTheActiveCommandsSelection()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            var designer = new Layout(new Design("D", "", 6, project), project);
            var first = new MoveCommand(designer);
            Polyline line = designer.EntManager.CreateLine(new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0) });
            // The selection is put on the first command before it is started.
            first.selectedEnties.Add(line);
            designer.StartCommand(first);
            var second = new MoveCommand(designer);
            designer.StartCommand(second);
            // The second command's selection holds exactly the first command's line, as the same
            // object.
            Assert.Same(line, Assert.Single(second.selectedEnties));
        }

        [Fact]
        public void EveryDefaultShortcutIsFoundByItsOwnKey()
        {
            var shortcuts = new BaseShortcutController();
            // Assert.Same fails if the lookup for a key and modifier returns another shortcut, for
            // example an earlier one with the same keys.
            Assert.All(shortcuts.Shortcuts, s => Assert.Same(s, shortcuts.GetShortcut(s.Key, s.KeyModifier)));
        }

        [Fact]
        public void NewUndoPointAfterUndoClearsRedo()
        {
            Project project = TestProject.Create(TestProject.NewFolder());
            var designer = new Layout(new Design("D", "", 5, project), project);
            designer.CommandUndoRedo = new UndoCommandController(designer, 10);
            Polyline line = designer.EntManager.CreateLine(new[] { new Vector3(0, 0, 0), new Vector3(1, 0, 0) });
            // Round 0 commits a move and undoes it, which fills the redo side. Round 1 commits a
            // new move, which must empty it.
            for (int i = 0; i < 2; i++)
            {
                designer.UndoRedoHelper.CreateUndo(new Entity[] { line });
                line.Move(new Vector3(1, 0, 0));
                designer.UndoRedoHelper.CreateRedo(new Entity[] { line });
                designer.CommandUndoRedo.CommitUndoPoint("Move", designer.UndoRedoHelper);
                if (i == 0) designer.CommandUndoRedo.ApplyUndo();
            }
            Assert.False(designer.CommandUndoRedo.CanRedo);
        }
    }
}
