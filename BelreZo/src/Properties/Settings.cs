namespace BelreZo.Properties
{
    internal sealed partial class Settings
    {
        // Mono writes a setting still at its default as an empty value, so each is set to itself before a save.
        public Settings()
        {
            SettingsSaving += (sender, e) =>
            {
                foreach (System.Configuration.SettingsPropertyValue value in PropertyValues)
                    value.PropertyValue = value.PropertyValue;
            };
        }
    }
}
