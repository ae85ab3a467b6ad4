/*
 * Holds the combined soldering settings read from a database model. Load fetches them into a
 * cached field, the property exposes that object for editing, and Save hands it back to Update.
 */
namespace BriteTra.ViewModel
{
    public class QuickAllSolderingsSetting
    {
        private ZalriVo.Total.TotalSolderingSetting _totalSolderingSetting = null;
        private QuickStore.Model.QuickDbAllSolderingsSetting _quickDbAllSolderingsSetting = null;
        public QuickAllSolderingsSetting(QuickStore.Model.QuickDbAllSolderingsSetting quickDbAllSolderingsSetting)
        {
            _quickDbAllSolderingsSetting = quickDbAllSolderingsSetting;
        }

        public void Load()
        {
            _totalSolderingSetting =_quickDbAllSolderingsSetting.Load();
        }

        public void Save()
        {
            _quickDbAllSolderingsSetting.Update(_totalSolderingSetting);
        }

        public ZalriVo.Total.TotalSolderingSetting TotalSolderingSetting
        {
            // This is null until Load has run, and Save writes back this same instance.
            get { return _totalSolderingSetting; }
        }

    }
}
