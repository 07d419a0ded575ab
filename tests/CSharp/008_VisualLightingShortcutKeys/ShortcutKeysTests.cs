/*
 * Checks the shortcut-key data layer without WPF. It covers XmlDataService reading the shipped
 * command and binding files, writing and re-reading bindings, defaults for commands outside a
 * category and for missing files, the WINDOWPLACEMENT XML round trip, BoundInteger clamping, and
 * the parser's empty and key-less inputs. Tests that write files use a unique temp path and delete
 * the file before asserting.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using VisualLightingShortcutKeys;
using VisualLightingShortcutKeys.DataLayer;
using Xunit;

namespace CYRINO.Tests.ShortcutKeys
{
    // 008 is WPF: only what loads without PresentationCore/PresentationFramework runs here under Mono.
    public class ShortcutKeysTests
    {
        /// <summary>
        /// A new GUID per call keeps tests running in parallel from sharing a file.
        /// </summary>
        static string TempFile() => Path.Combine(Path.GetTempPath(), "shortcutkeys_" + Guid.NewGuid().ToString("N") + ".xml");

        [Fact]
        public void ShippedCommandsAndBindingsFilesLoad()
        {
            var service = new XmlDataService();
            var commands = service.ReadCommandModels(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Commands.xml")).ToList();

            // The shipped Commands.xml yields four commands in file order, two per category. The
            // first command defaults to Ctrl+O, and the shipped KeyBindings.xml holds no bindings.
            Assert.Equal(new[] { "File", "File", "Selection", "Selection" }, commands.Select(c => c.Category));
            Assert.Equal(new[] { "1", "2", "210", "211" }, commands.Select(c => c.ID));
            Assert.Equal("Ctrl+O", commands[0].DefaultKeyBinding);
            Assert.Empty(service.ReadKeyBindingModels(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KeyBindings.xml")));
        }

        [Fact]
        public void SavedBindingsReadBackIncludingAClearedOne()
        {
            string file = TempFile();
            var service = new XmlDataService();
            service.SaveKeyBindingModels(file, new[]
            {
                new KeyBindingModel { CommandTag = "FileOpen", Value = "Ctrl+Shift+O" },
                new KeyBindingModel { CommandTag = "FileSave", Value = "" },
            });

            var read = service.ReadKeyBindingModels(file).ToList();
            File.Delete(file);

            Assert.Equal(new[] { "FileOpen", "FileSave" }, read.Select(b => b.CommandTag));
            // The cleared binding comes back as an empty string, not null, and the order of the
            // saved list is kept.
            Assert.Equal(new[] { "Ctrl+Shift+O", "" }, read.Select(b => b.Value));
        }

        [Fact]
        public void CommandOutsideANamedCategoryIsUnknownAndMissingFilesGiveNothing()
        {
            string file = TempFile();
            // The Command sits in a Group element rather than a named category, and it has no
            // description or default-binding attributes.
            new XElement("Commands", new XElement("Group", new XElement("Command",
                new XAttribute("ID", "7"), new XAttribute("Tag", "T"), new XAttribute("Name", "N")))).Save(file);
            var service = new XmlDataService();

            var command = service.ReadCommandModels(file).Single();
            File.Delete(file);

            Assert.Equal("Unknown", command.Category);
            Assert.Null(command.Description);
            Assert.Null(command.DefaultKeyBinding);
            // The file was deleted above, so these reads check that a missing file yields an empty
            // sequence instead of throwing.
            Assert.Empty(service.ReadCommandModels(file));
            Assert.Empty(service.ReadKeyBindingModels(file));
        }

        [Fact]
        public void WindowPlacementSurvivesTheXmlSettingString()
        {
            // The same serializer, writer and encoding WindowPlacement.GetPlacement / SetPlacement use.
            var serializer = new XmlSerializer(typeof(WINDOWPLACEMENT));
            // Normal position 10,20 to 810,620 must come back as 800 wide and 600 high.
            var placement = new WINDOWPLACEMENT { showCmd = 1, minPosition = new POINT(-1, -1), normalPosition = new RECT(10, 20, 810, 620) };
            string xml;
            using (var memoryStream = new MemoryStream())
            using (var writer = new XmlTextWriter(memoryStream, Encoding.UTF8))
            {
                serializer.Serialize(writer, placement);
                xml = new UTF8Encoding().GetString(memoryStream.ToArray());
            }

            WINDOWPLACEMENT back;
            using (var memoryStream = new MemoryStream(new UTF8Encoding().GetBytes(xml)))
            {
                back = (WINDOWPLACEMENT)serializer.Deserialize(memoryStream);
            }

            Assert.Equal(600, back.normalPosition.Bottom - back.normalPosition.Top);
            Assert.Equal(800, back.normalPosition.Right - back.normalPosition.Left);
            Assert.Equal(-1, back.minPosition.X);
            Assert.Equal(1, back.showCmd);
        }

        [Fact]
        public void BoundIntegerClampsAndTheMinimumWins()
        {
            // Values below the minimum rise to it and values above the maximum fall to it. With
            // min 500 above max 300 the result is 500, so the minimum is applied last.
            Assert.Equal(400, 100.BoundInteger(400, 1280));
            Assert.Equal(1280, 2000.BoundInteger(400, 1280));
            Assert.Equal(800, 800.BoundInteger(400, 1280));
            Assert.Equal(500, 100.BoundInteger(500, 300));
        }

        [Fact]
        public void ParserGivesNoKeyForAnEmptyBindingAndThrowsWithoutAKeyPart()
        {
            // Mono's KeyConverter throws NotImplementedException, so parts naming a key are not parsed here.
            Assert.Null(KeyBindingParser.ParseDisplayValue(null));
            Assert.Null(KeyBindingParser.ParseDisplayValue(""));
            // Modifiers with no key part throw InvalidOperationException instead of returning
            // null.
            Assert.Throws<InvalidOperationException>(() => KeyBindingParser.ParseDisplayValue("Ctrl+Shift"));
        }
    }
}
