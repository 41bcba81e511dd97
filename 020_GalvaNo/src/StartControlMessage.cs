/*
 * Holds the selected category list and a template-downloaded flag, raising searchConditionChanged
 * when a different list object is assigned and templateDownloaded each time the flag is set to
 * true. The list stays null until SetDefaultValues creates it; later calls clear the same list in
 * place without any event.
 */
using System;
using System.Collections.Generic;


namespace GalvaNo
{
    public class StartControlMessage
    {
        #region definitions

        public delegate void SearchConditionChangedHandler(object sender, StartControlEventArgs e);

		public class StartControlEventArgs : EventArgs
		{
            private readonly List<string> _selectedCategoryList;

            public StartControlEventArgs(List<string> selectedCategoryList) 
			{
                this._selectedCategoryList = selectedCategoryList;
			}

            public List<string> SelectedCategoryList
			{
                get
				{
					return _selectedCategoryList; 
				}
			}
		}

        public delegate void TemplateDownloadedHandler(object sender, EventArgs e);

        #endregion definitions

        #region vars

        private List<string> _selectedCategoryList;
        /// <summary>
        /// マスタ登録云々でテンプレートがダウンロード筈がされたか？
        /// </summary>
        private bool _templateDownloaded;

        #endregion vars

        #region events

        public event SearchConditionChangedHandler searchConditionChanged;
        public event TemplateDownloadedHandler templateDownloaded;

        #endregion events

        #region publics

        public void SetDefaultValues()
        {
            if (_selectedCategoryList == null)
            {
                _selectedCategoryList = new List<string>();
            }
            else
            {
                // Clearing keeps the same list object, so references held by earlier event args
                // see it empty.
                _selectedCategoryList.Clear();
            }
        }

        public List<string> SelectedCategoryList
        {
            get
            {
                return _selectedCategoryList; 
            }
            set
            {
                // This compares references: adding to, clearing or reassigning the current list
                // raises nothing, only a different instance notifies, and the args share that
                // instance rather than a copy; assigning null to a non-null list also notifies.
                if ((_selectedCategoryList != value))
                {
                    _selectedCategoryList = value;

                     if (searchConditionChanged != null)
					{
                        StartControlEventArgs e = new StartControlEventArgs(_selectedCategoryList);
                        searchConditionChanged(this, e);
					}
                }
            }
        }

        /// <summary>
        /// テンプレートデータのダウンロードを実施したか?(マスタ登録画面から遷移した場合を除く)
        /// </summary>
        public bool TemplateDownloaded
        {
            get => _templateDownloaded; 
            set
            {
                _templateDownloaded = value;

                // Setting false only stores the value; setting true raises the event every time,
                // even if it was already true, and handlers receive null instead of EventArgs.
                if (!_templateDownloaded || templateDownloaded == null)
                {
                    return;
                }

                //テンプレートがダウンロードされたらイベントは通知する！！！
                templateDownloaded(this, null);
            }
        }

        #endregion publics
    }
}
