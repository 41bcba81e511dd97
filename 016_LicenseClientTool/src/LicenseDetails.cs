/*
 * Shows the features of one license in a property grid. On load it asks the license manager for
 * the features matching the four values given to the constructor. Each feature becomes a Product
 * whose Features list holds one LicensedItem per option word. The resulting Products collection is
 * then bound to the grid.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;

namespace LicenseClientTool
{
    public partial class LicenseDetails : Form
    {
#region Members
        private string m_licenseType = "";
        private string m_serverName = "";
        private string m_portNumber = "";
        private string m_licenseContent = "";
#endregion

#region Constructor
        public LicenseDetails(string licenseType,
                              string serverName,
                              string portNumber,
                              string licenseContent)
        {
            InitializeComponent();
            m_licenseType = licenseType;
            m_serverName = serverName;
            m_portNumber = portNumber;
            m_licenseContent = licenseContent;
        }
#endregion

#region Form Events
        private void LicenseDetails_Load(object sender, EventArgs e)
        {
            // Collects one Product per feature; this collection is what the grid ends up showing.
            Products products = new Products();

            List<LicenseManager.CPFeatureInfo> features = LicenseManager.CPLicenseManager.GetLicenseFeatures(m_licenseType,
                                                                                                              m_serverName,
                                                                                                              m_portNumber,
                                                                                                              m_licenseContent);
            foreach(LicenseManager.CPFeatureInfo featureInfo in features)
            {
                Product product = new Product();
                product.Name = featureInfo.Feature;
                product.ExpirationDate = featureInfo.End;
                product.Comment = featureInfo.Comment;

                string guid;
                // When the feature name parses as a GUID, the comment text is shown as the name
                // instead; the parsed guid itself is not used.
                if (LicenseClientTool.IsValidGuidString(product.name, out guid))
                {
                    product.Name = product.comment;
                }

                // Options is a space-separated list. Consecutive spaces yield empty entries, which
                // the check below skips, so "A  B" gives two items, A and B.
                foreach (string item in featureInfo.Options.Split(' '))
                {
                    if (item != "")
                    {
                        LicensedItem licensedItem = new LicensedItem();
                        licensedItem.Name = item;
                        // Each option carries its product's expiration date.
                        licensedItem.ExpirationDate = product.expirationDate;
                        product.Features.Add(licensedItem);
                    }
                }

                products.Add(product);
            }

            // NoSort keeps products and features in the order the license manager returned them,
            // rather than alphabetical order.
            propertyGrid1.PropertySort = PropertySort.NoSort;

            propertyGrid1.SelectedObject = products;
            // Expanding comes after setting SelectedObject so every product's nested entries are
            // visible when the form opens.
            propertyGrid1.ExpandAllGridItems();
        }
#endregion
    }
}
