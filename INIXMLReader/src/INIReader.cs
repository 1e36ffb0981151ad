/*
 * Looks up one value in an XML file laid out like INI sections, reading it forward only with an
 * XmlTextReader. Each public GetXMLSection overload stores the section and item in fields and then
 * calls GetSelection. GetSelection stops at the first element named after the section and hands
 * the positioned reader to GetXMLValue. GetXMLValue reads on from that element, using the shared
 * Section field to know when to stop. An empty string means nothing matched.
 */
using System;

namespace INIXMLReader
{
    public class INIReader
    {
        string FileName;
        string Section;
        string Item;
        string Value;

        public INIReader()
        {
            FileName = "";
        }

        //手動建構子(初始化傳入參數)  
        public INIReader(String sFileName)
        {
            FileName = sFileName;
        }

        //另一種連結參數傳遞方式
        public string GetXMLSection(string sSection, string sItem, string sFileName)
        {
            Section = sSection;
            Item = sItem;
            FileName = sFileName;
            Value = "";
            return GetSelection();
        }

        /// <summary>
        /// Uses the file name given to the constructor; after the parameterless constructor that
        /// name is empty, so use the three-argument overload instead.
        /// </summary>
        public string GetXMLSection(string sSection, string sItem)
        {
            Section = sSection;
            Item = sItem;
            Value = "";
            return GetSelection();
        }
 
        //讀取Ini內容
        private string GetSelection()
        {
            string sReturn = "";

            var mReader = new System.Xml.XmlTextReader(FileName);
            // A null resolver means external resources such as DTDs that the file points to are
            // not fetched.
            mReader.XmlResolver = null;
  
            //開始讀取xml NodeType:判斷節點是 Element & Text
            do
            {
                switch (mReader.NodeType)
                {
                    case System.Xml.XmlNodeType.Element:
                        if (mReader.Name == Section)
                        {
                            // The reader is still on the section element, so that element's own
                            // attributes are searched first.
                            sReturn = GetXMLValue(mReader, Item);
                            mReader.Close();
                            return sReturn;
                        }
                        break;
                }

            } while (mReader.Read());

            mReader.Close();
            return sReturn;
        }

        /// <summary>
        /// 尋値 
        /// </summary>
        /// <param name="mReader">讀取模組</param>
        /// <param name="sItem">項目</param>
        /// <returns>string</returns>  
        private string GetXMLValue(System.Xml.XmlTextReader mReader, string sItem)
        {
            bool bSwitch = false;

            do
            {
                switch (mReader.NodeType)
                {
                    case System.Xml.XmlNodeType.Element:

                        if (mReader.HasAttributes)
                        {
                            // Matches on attribute values, not names: for <add key="Port"
                            // value="80"/> and item "Port", the next attribute gives "80".
                            while (mReader.MoveToNextAttribute())
                            {
                                if (mReader.Value == sItem)
                                {
                                    //讀取至下一個attribute
                                    mReader.MoveToNextAttribute();
                                    return mReader.Value;
                                }
                            }
                            mReader.MoveToElement();
                        }

                        //取得該節點數值
                        if (mReader.Name == sItem)
                        {
                            // The flag makes the next text node the answer, so <Port>80</Port>
                            // also yields "80".
                            bSwitch = true;
                        }

                        break;

                    case System.Xml.XmlNodeType.Text:
                        if (bSwitch == true)
                        {
                            return mReader.Value;
                        }

                        break;

                    // The closing tag of the section, or of the wanted item, ends the search.
                    case System.Xml.XmlNodeType.EndElement:
                        if (mReader.Name == Section || bSwitch)
                        {
                            return "";
                        }

                        break;
                }

            } while (mReader.Read());

            // The document ended without a match.
            return "";
        }
    }
}
