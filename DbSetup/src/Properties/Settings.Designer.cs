namespace DbSetup.Properties

{
    /// <summary>
    /// Settings Designer
    /// </summary>

    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]

    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0")]

    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        public static Settings Default
        {
            get
            {
                return defaultInstance;
            }
        }

        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=dbhost.example;Initial Catalog=RecipeDatabase;Integrated Security=True")]

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]

        [global::System.Configuration.ApplicationScopedSettingAttribute()]

        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]

        public string RecipeDatabaseConnectionString
        {
            get
            {
                return ((string)(this["RecipeDatabaseConnectionString"]));
            }
        }
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=dbhost.example;Initial Catalog=Batchdatabase;Integrated Security=True")]

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        
        public string BatchdatabaseConnectionString
        {
            get
            {
                return ((string)(this["BatchdatabaseConnectionString"]));
            }
        }
    }
}
