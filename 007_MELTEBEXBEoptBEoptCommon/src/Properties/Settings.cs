namespace MELTEBEX.BEopt.BEoptCommon.Properties
{
    public sealed partial class Settings
    {
        public Settings()
        {
            // Mono's settings provider saves a setting that was never assigned as an empty value,
            // so every setting is assigned its own value before a save.
            this.SettingsSaving += (sender, e) =>
            {
                foreach (global::System.Configuration.SettingsProperty property in this.Properties)
                    this[property.Name] = this[property.Name];
            };
        }
    }
}
