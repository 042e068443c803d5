namespace DortaVelCommon.Data
{
    /// <summary>The statuses the exam client reports while it scores (frmMainFlow).</summary>
    public enum DORTAVELStatus
    {
        SkillScoring = Constant.ClientStatus.SkillScoring
    }
}
