using System.Collections.Generic;
using System.Xml.Serialization;

namespace Cyvinex
{
	/// <summary>
	/// Image record serialized to the XML file written next to each filed image.
	/// </summary>
	public class ImageInfomation
	{

        [XmlElement()]
        public string ID;
        //日付
        [XmlElement()]
        public System.DateTime ImageDate;
        //撮影機器の指定
        [XmlElement()]
        public ExeIDEnum ExeID;
        //レントゲン画像のタイプ
        [XmlElement()]
        public ImageTypeEnum ImageType;
        //ソースファイルのPATH
        [XmlElement()]
        public string SourceFile;
        //ソースファイルのPATH
        [XmlElement()]
        public string TW3DSourceDir;
        //TW3DのUIDシリーズ
        [XmlElement()]
        public string SeriesUID;
        //TW3Dのスタディー
        [XmlElement()]
        public string StudyUID;
        //レントゲン画像が表示するかどうかのフラグ
        [XmlElement()]
        public bool Visible;
        //保存したレントゲン画像と１対１に対応する連携結果
        [XmlElement()]
        public string[] D;
        //保存したレントゲン画像と対応する連携結果
        [XmlElement()]
        public string[] SetInfomation;
        //部位メモ
        [XmlElement()]
        public string Biko;
        //付箋紙
        [XmlElement()]
        public List<string> Fusen;
        //動画か
        [XmlAttribute()]
        public bool StdVideo;
        //カルテ番号
        [XmlAttribute()]
        public string KNo;
        //プリントのXMLFILENAME
        [XmlElement()]
        public string PrintXMLFile;
        /// <summary>
        /// Not written to the XML.
        /// </summary>
        [XmlIgnore()]
        public string XmlFile;

        public ImageInfomation()
        {
            ID = "";
            SourceFile = "";
            TW3DSourceDir = "";
            SeriesUID = "";
            StudyUID = "";
            Visible = true;
            // D holds 91 entries indexed by tooth number, each "0" or "1"; unused indices stay
            // "0".
            D = new string[91];
            // SetInfomation has 31 slots, but only indices 0 to 20 are set to an empty string; 21
            // to 30 stay null.
            SetInfomation = new string[31];
            Biko = "";
            StdVideo = false;
            KNo = "";
            PrintXMLFile = "";
            XmlFile = "";
            for (int i = 0; i <= 90; i++)
            {
                D[i] = "0";
            }
            // The loop stops at 20, so the slots above stay null.
            for (int i = 0; i <= 20; i++)
            {
                SetInfomation[i] = "";
            }
        }
	}
}
