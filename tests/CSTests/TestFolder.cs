using System;
using System.IO;
using CAREWare_Translator_Utility;

namespace CSTests
{
    /// <summary>
    /// A fresh Config Folder in the temp folder for one test: ImportUtil.config points at it, the
    /// current directory is the application folder, and the settings file the test found is put
    /// back afterwards.
    /// </summary>
    public sealed class TestFolder : IDisposable
    {
        public readonly string Root = Path.Combine(Path.GetTempPath(), "cwtu-" + Guid.NewGuid().ToString("N"));
        private readonly byte[] saved = File.Exists(ConfigManager.ConfigFilePath) ? File.ReadAllBytes(ConfigManager.ConfigFilePath) : null;

        public TestFolder()
        {
            Directory.CreateDirectory(Root);
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            if (File.Exists(ConfigManager.ConfigFilePath)) File.Delete(ConfigManager.ConfigFilePath);
            ConfigManager.ConfigDS = null;
            ConfigManager.SetConfigValue("ReadFromDirectory", Root);
            ConfigManager.SetConfigValue("SaveToDirectory", Root);
        }

        /// <summary>Copies a workbook of tests/data to a new folder of the Config Folder.</summary>
        public string CopyData(string name, string folder)
        {
            var target = Path.Combine(Root, folder);
            Directory.CreateDirectory(target);
            target = Path.Combine(target, name);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestData", name), target);
            return target;
        }

        public string Log => File.ReadAllText(Directory.GetFiles(jEventLogger.LogFileDirectory)[0]);

        public void Dispose()
        {
            ConfigManager.ConfigDS = null;
            if (saved == null) File.Delete(ConfigManager.ConfigFilePath); else File.WriteAllBytes(ConfigManager.ConfigFilePath, saved);
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }
    }
}
