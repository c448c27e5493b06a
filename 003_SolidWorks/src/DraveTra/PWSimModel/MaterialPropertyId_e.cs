namespace DraveTra.PWSimModel
{
    /// <summary>
    /// Units argument UserPMPage passes to GetPropertyByName; 3 is N/mm², as cPWFKM's
    /// MaterialPropertyOption.
    /// </summary>
    public enum MaterialPropertyId_e
    {
        msDoubleId = 3
    }
}
