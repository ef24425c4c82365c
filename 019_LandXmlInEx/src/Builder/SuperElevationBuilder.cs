using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
#if !Debug
using Autodesk.Civil.DataShortcuts;
#endif
using Legacy.WPF;
using LandXmlInEx.Models;
using AcCorridor = Autodesk.Civil.DatabaseServices.Corridor;
using AcSurface = Autodesk.Civil.DatabaseServices.Surface;
using AcTinSurface = Autodesk.Civil.DatabaseServices.TinSurface;

namespace LandXmlInEx.Builder;

public class SuperElevationBuilder : Builder<SuperElevationBuilder>
{
   private double AlignmentBegin { get; set; }
   private double AlignmentEnd { get; set; }
   private double NormalCrown { get; set; }
   bool SingleLaneRoad { get; set; }

   private readonly Dictionary<double, bool> _distAndCcw = new Dictionary<double, bool>();
   public void SetAlignInfo(List<object> ali, XmlNamespaceManager namespaceManager)
   {
      // スタート
      AlignmentBegin = Convert.ToDouble((ali.First() as XElement)?.Attribute("staStart")?.Value);
      // 終点は長さを足して計算
      AlignmentEnd = AlignmentBegin + Convert.ToDouble((ali.First() as XElement)?.Attribute("length")?.Value);

      // 幾何線形の情報から、始点からの距離を取得、時計回りかどうか取得
      var geomAlign = ((ali.First() as XElement ?? throw new InvalidOperationException()).XPathEvaluate(".//prefix:CoordGeom", namespaceManager) as IEnumerable<object>)?.FirstOrDefault();
      double dist = AlignmentBegin;
      if (geomAlign != null)
         foreach (var element in ((XElement)geomAlign).Elements())
         {
            string length = element.Attribute("length")?.Value;
            var rotation = element.Attribute("rot")?.Value ?? "ccw";
            _distAndCcw.Add(dist, string.Compare(rotation, "cw", StringComparison.OrdinalIgnoreCase) != 0);
            dist += Convert.ToDouble(length);
         }

      // 法線方向横断勾配Normalの取得
      if (((ali.First() as XElement ?? throw new InvalidOperationException()).XPathEvaluate("./prefix:Feature[@name='SuperelevationConfig']/prefix:Property[@label='normalCrown']/@value", namespaceManager) as IEnumerable<object>)?.FirstOrDefault() is { } val)
      {
         NormalCrown = Convert.ToDouble((val as XAttribute)?.Value);
      }

      // 単一車線道路フラグの取得
      if (((ali.First() as XElement ?? throw new InvalidOperationException()).XPathEvaluate("./prefix:Feature[@name='SuperelevationConfig']/prefix:Property[@label='singleLaneRoad']/@value", namespaceManager) as IEnumerable<object>)?.FirstOrDefault() is { } singleValue)
      {
         SingleLaneRoad = (singleValue as XAttribute)?.Value == "true";
      }
   }

   // pos以下で最大のキーに登録された回転方向を返す
   private bool IsCcw(double pos)
   {
      // _distAndCcwは出来る限り既に登録された値を使って
      // もし登録がなければ、最大になったSTAで登録されている回転方向をさがす
      bool cw = false;

      foreach (var item in _distAndCcw)
      {
         // キーが指定値以下であれば格納
         if (item.Key < pos + 0.00001)
         {
            cw = item.Value;
         }
      }
      return cw;
   }

   private static string convertToStaString(double value)
   {
      return value.ToString("F8") + "m";
   }

   private static string convertToStaStringF2(double value)
   {
      double valuem = value * 0.01;
      var str = valuem.ToString("F4").Split('.');
      return str[0] + "+" + str[1].Substring(0, 2) + "." + str[1].Substring(2, 2) + "m";
   }

   public void Build(DBProvider provider, ObjectId alignmentId, List<object> superElevations, XmlNamespaceManager namespaceManager)
   {
      // 情報を格納して、最後にCivil3dに取り込ませる
      List<SuperElevationItem> superelevationList = new List<SuperElevationItem>();

      // 開始点のスーパーエレベーション
      SuperElevationItem BeginAlignSelev = new SuperElevationItem();
      BeginAlignSelev.Grp = "";
      BeginAlignSelev.Desc = "Begin Alignment";
      BeginAlignSelev.Station = convertToStaString(AlignmentBegin);
      BeginAlignSelev.LeftOutsideSlode = -NormalCrown;              // %表示
      BeginAlignSelev.RightOutsideSlode = -NormalCrown;
      superelevationList.Add(BeginAlignSelev);

      // Civil線形から取得した回転方向から情報を抜き出す
      double superelevFull = 0.0;
      short count = 0;
      foreach (object element in superElevations)
      {
         if (!(element is XElement)) continue;
         bool isOK = true;
         foreach (XElement element1 in (element as XElement)!.Elements())
         {
            if (element1.Name.LocalName == "AdverseSE" && element1.Value == "non-adverse")
            {
               isOK = false;
               break;
            }
         }

         // 情報を全て取得してから格納する
         foreach (XElement element1 in (element as XElement)!.Elements())
         {
            // 内容はattributeからはとれない
            if (element1.Name.LocalName == "FullSuperelev")
            {
               superelevFull = Convert.ToDouble(element1.Value);
            }
         }
         double fullStaBegin = 0.0;
         double fullStaEnd = 0.0;
         double beginRunoff = 0.0;
         double endRunoff = 0.0;
         // singleLaneRoad処理
         List<double> ReverseCrownSta = new List<double>();
         bool isBeginRunoff = false;
         bool isEndRunoff = false;
         count++;
         foreach (XElement element1 in (element as XElement)!.Elements())
         {
            if (element1.Name.LocalName == "BeginRunoutSta")
            {
               SuperElevationItem superelev = new SuperElevationItem();
               superelev.Grp = count.ToString();
               superelev.Desc = "End Normal Crown";
               double endNormalCrown = Convert.ToDouble(element1.Value);
               superelev.Station = convertToStaString(endNormalCrown);
               superelev.LeftOutsideSlode = -NormalCrown;
               superelev.RightOutsideSlode = -NormalCrown;
               superelevationList.Add(superelev);
            }

            if (element1.Name.LocalName == "BeginRunoffSta" || element1.Name.LocalName == "StartofRunoutSta")
            {
               SuperElevationItem superelev = new SuperElevationItem();
               superelev.Grp = count.ToString();
               superelev.Desc = "Level Crown";
               double levelCrown = Convert.ToDouble(element1.Value);
               superelev.Station = convertToStaString(levelCrown);
               if (IsCcw(levelCrown))
               {
                  superelev.LeftOutsideSlode = -NormalCrown;
                  superelev.RightOutsideSlode = 0.0;
               }
               else
               {
                  superelev.LeftOutsideSlode = 0.0;
                  superelev.RightOutsideSlode = -NormalCrown;
               }
               superelevationList.Add(superelev);
               if (element1.Name.LocalName=="StartofRunoutSta")
               {
                  isEndRunoff = true;
                  endRunoff = levelCrown;
               }
               if (element1.Name.LocalName == "BeginRunoffSta")
               {
                  isBeginRunoff = true;
                  beginRunoff = levelCrown;
               }
            }

            if (element1.Name.LocalName == "FullSuperSta")
            {
               SuperElevationItem superelev = new SuperElevationItem();
               superelev.Grp = count.ToString();
               superelev.Desc = "Begin Full Super";
               double beginFullSuper = Convert.ToDouble(element1.Value);
               superelev.Station = convertToStaString(beginFullSuper);
               if (IsCcw(beginFullSuper))
               {
                  superelev.LeftOutsideSlode = superelevFull;
                  superelev.RightOutsideSlode = -superelevFull;
               }
               else
               {
                  superelev.LeftOutsideSlode = superelevFull;
                  superelev.RightOutsideSlode = -superelevFull;
               }
               superelevationList.Add(superelev);
               fullStaBegin = beginFullSuper;
            }

            if (element1.Name.LocalName == "RunoffSta")
            {
               SuperElevationItem superelev = new SuperElevationItem();
               superelev.Grp = count.ToString();
               superelev.Desc = "End Full Super";
               double endFullSuper = Convert.ToDouble(element1.Value);
               superelev.Station = convertToStaString(endFullSuper);
               if (IsCcw(endFullSuper))
               {
                  superelev.LeftOutsideSlode = superelevFull;
                  superelev.RightOutsideSlode = -superelevFull;
               }
               else
               {
                  superelev.LeftOutsideSlode = superelevFull;
                  superelev.RightOutsideSlode = -superelevFull;
               }
               superelevationList.Add(superelev);
               fullStaEnd = endFullSuper;
            }

            if (element1.Name.LocalName == "EndofRunoutSta")
            {
               SuperElevationItem superelev = new SuperElevationItem();
               superelev.Grp = count.ToString();
               superelev.Desc = "Begin Normal Crown";
               double startNormal = Convert.ToDouble(element1.Value);
               superelev.Station = convertToStaString(startNormal);
               superelev.LeftOutsideSlode = -NormalCrown;
               superelev.RightOutsideSlode = -NormalCrown;
               superelevationList.Add(superelev);
            }

            // singleLaneRoadフラグで役割分担
            if (element1.Name.LocalName == "Feature")
            {
               // RerverseCrownの場合
               if (element1.Attribute("name")?.Value == "ReverseCrown")
               {
                  foreach (var item in (element1.XPathEvaluate("./prefix:Property[@label='sta']", namespaceManager) as IEnumerable<object>)!.ToList())
                  {
                     SuperElevationItem superelev = new SuperElevationItem();
                     superelev.Grp = count.ToString();
                     superelev.Desc = "Reverse Crown";
                     double sta = Convert.ToDouble((item as XElement)!.Attribute("value")?.Value);
                     superelev.Station = convertToStaString(sta);
                     if (IsCcw(sta))
                     {
                        superelev.LeftOutsideSlode = -NormalCrown;
                        superelev.RightOutsideSlode = NormalCrown;
                     }
                     else
                     {
                        superelev.LeftOutsideSlode = NormalCrown;
                        superelev.RightOutsideSlode = -NormalCrown;
                     }
                     superelevationList.Add(superelev);
                     ReverseCrownSta.Add(sta);
                  }
               }
               // FlatStaの場合
               if (element1.Attribute("name")?.Value == "FlatSta")
               {
                  foreach (var item in (element1.XPathEvaluate("./prefix:Property[@label='sta']", namespaceManager) as IEnumerable<object>)!.ToList())
                  {
                     SuperElevationItem superelev = new SuperElevationItem();
                     superelev.Grp = count.ToString();
                     superelev.Desc = "Reverse Crown";
                     double sta = Convert.ToDouble((item as XElement)!.Attribute("value")?.Value);
                     superelev.Station = convertToStaString(sta);
                     superelev.LeftOutsideSlode = 0.0;
                     superelev.RightOutsideSlode = 0.0;
                     superelevationList.Add(superelev);
                  }
               }
            }
         }

         if (isOK)
         {
            bool isBeginRC = false;
            bool isEndRC = false;
            foreach (var item in ReverseCrownSta)
            {
               if (item < fullStaBegin) isBeginRC = true;
               if (item > fullStaEnd) isEndRC = true;
            }

            double beginNextToLevel = 0.0; // BeginRunoffに最も近い値
            double endNextToLevel = 0.0;   // EndRunoffに最も近い値
            if (!isBeginRC)
            {
               // もしBeginRunoffが取得できていれば
               if (isBeginRunoff)
               {
                  SuperElevationItem superelev = new SuperElevationItem();
                  superelev.Grp = count.ToString();
                  superelev.Desc = "Reverse Crown";

                  beginNextToLevel = beginRunoff + (NormalCrown / Math.Abs(superelevFull) * (fullStaBegin - beginRunoff));
                  superelev.Station = convertToStaString(beginNextToLevel);
                  if (IsCcw(beginNextToLevel))
                  {
                     superelev.LeftOutsideSlode = -NormalCrown;
                     superelev.RightOutsideSlode = NormalCrown;
                  }
                  else
                  {
                     superelev.LeftOutsideSlode = NormalCrown;
                     superelev.RightOutsideSlode = -NormalCrown;
                  }
                  superelevationList.Add(superelev);
               }
            }
            if (!isEndRC)
            {
               // もしEndRunoffが取得できていれば
               if (isEndRunoff)
               {
                  SuperElevationItem superelev = new SuperElevationItem();
                  superelev.Grp = count.ToString();
                  superelev.Desc = "Reverse Crown";

                  endNextToLevel = endRunoff - (NormalCrown / Math.Abs(superelevFull) * (endRunoff - fullStaEnd));
                  superelev.Station = convertToStaString(endNextToLevel);
                  if (IsCcw(endNextToLevel))
                  {
                     superelev.LeftOutsideSlode = -NormalCrown;
                     superelev.RightOutsideSlode = NormalCrown;
                  }
                  else
                  {
                     superelev.LeftOutsideSlode = NormalCrown;
                     superelev.RightOutsideSlode = -NormalCrown;
                  }
                  superelevationList.Add(superelev);
               }
            }

         }

      }
      {

         // 終点のスーパーエレベーション
         SuperElevationItem EndAlignSelev = new SuperElevationItem();
         EndAlignSelev.Grp = "";
         EndAlignSelev.Desc = "End Alignment";
         EndAlignSelev.Station = convertToStaString(AlignmentEnd);
         if (IsCcw(AlignmentEnd))
         {
            EndAlignSelev.LeftOutsideSlode = -NormalCrown;
            EndAlignSelev.RightOutsideSlode = -NormalCrown;
         }
         else
         {
            EndAlignSelev.LeftOutsideSlode = -NormalCrown;
            EndAlignSelev.RightOutsideSlode = -NormalCrown;
         }
         superelevationList.Add(EndAlignSelev);

         // Civil内に取り込む
         if (superelevationList.Count > 2)
         {
            string tempname = Path.Combine(Path.GetTempPath(), "landxmltemp.csv");

            using (var stream = new StreamWriter(tempname))
            {
               stream.WriteLine("Superelevation Region,Station,Description,Smoothing Curve Length,Left Outside Shoulder,Left Outside Lane,Left Inside Lane,Left Inside Shoulder,Right Outside Shoulder,Right Outside Lane,Right Inside Lane,Right Inside Shoulder");
               foreach (SuperElevationItem superelev in superelevationList)
               {
                  stream.WriteLine("{0},{1},{2},0,{3:F2}%,{3:F2}%,0.00%,0.00%,{4:F2}%,{4:F2}%,0.00%,0.00%", superelev.Grp, superelev.Station, superelev.Desc, superelev.LeftOutsideSlode, superelev.RightOutsideSlode);
               }
            }
            using (provider.Transaction.GetObject(alignmentId, OpenMode.ForWrite) as Alignment)
            {
               SuperelevationCurveCollection.ImportSuperelevationDataFromFile(tempname, alignmentId, true);
            }
         }
      }
   }

   public void Build(DBProvider provider, ObjectId alignmentId, List<object> slopeList, List<object> coordGeom, XmlNamespaceManager namespaceManager)
   {
      // 情報を格納して、最後にCivil3dに取り込ませる
      List<SuperElevationItem> superelevationList = new List<SuperElevationItem>();

      // 開始点のスーパーエレベーション
      SuperElevationItem BeginAlignSelev = new SuperElevationItem();
      BeginAlignSelev.Grp = "";
      BeginAlignSelev.Desc = "Begin Alignment";
      BeginAlignSelev.Station = convertToStaStringF2(AlignmentBegin);
      BeginAlignSelev.LeftOutsideSlode = -NormalCrown;              // %表示
      BeginAlignSelev.RightOutsideSlode = -NormalCrown;
      superelevationList.Add(BeginAlignSelev);

      // 既存の円弧始点終点
      List<double> oldStaList = new List<double>();
      List<double> newStaList = new List<double>();

      double newSta = AlignmentBegin;  // 既存始点の累積延長の計算用
      bool beforeCurve = false;   // 前のエレメントが円弧だったかどうか判別用


      // element取得
      foreach (object element in coordGeom)
      {
         if (!(element is XElement)) continue;
         foreach (XElement element1 in (element as XElement)!.Elements())
         {
            newSta += double.Parse(element1.Attribute("length")!.Value.ToString());
            newStaList.Add(newSta);

            if (beforeCurve)
            {
               oldStaList.Add(newSta);
            }

            if (element1.Name.LocalName == "Curve")
            {
               beforeCurve = true;
            }
            else
            {
               beforeCurve = false;
            }
         }
         // 一番終わりの長さはEndAlignment
         oldStaList.Add(AlignmentEnd);
      }


      // hori取得
      // 既存始点まで挿入セットの割当をになう

      Dictionary<double, double[]> tempDict = new Dictionary<double, double[]>();
      double sta = 0.0;
      double[] hori = new double[2];
      var roundNewStaList = new List<double>(newStaList.Select(num => Math.Round(num, 3)));

      foreach (object element in slopeList)
      {
         if (!(element is XElement)) continue;
         foreach (XElement element1 in (element as XElement)!.Elements())
         {
            string[] element2 = element1.LastAttribute.Value.ToString().Split(' ');
            double staStart = double.Parse(element2[0]);
            double[] elementHori = { double.Parse(element2[1]), double.Parse(element2[2]) };

            while (newStaList.Count > 0 && Math.Round(newStaList[0],3) < Math.Round(staStart,3))
            {
               if (Math.Round(sta,3) != Math.Round(newStaList[0],3))
               {
                  double staLen = 0.0;
                  double staLen2 = 0.0;
                  double[] horiNew = new double[2];
                  staLen = newStaList[0] - sta;
                  staLen2 = staStart - newStaList[0];

                  horiNew[0] = (staLen2 * hori[0] + staLen * elementHori[0]) / (staLen + staLen2);
                  horiNew[1] = (staLen2 * hori[1] + staLen * elementHori[1]) / (staLen + staLen2);

                  tempDict.Add(newStaList[0], horiNew);
                  tempDict.Add(newStaList[0] + 0.000000001, horiNew);
               }
               newStaList.RemoveAt(0);
            }

            sta = staStart;
            hori = elementHori;
            tempDict.Add(staStart, elementHori);
         }
      }

      int count = 1;
      int counter = 1;
      foreach (var v in tempDict) {
         SuperElevationItem superelev = new SuperElevationItem();

         superelev.Desc = "手動測点(" + counter.ToString() + ")";
         superelev.Station = convertToStaStringF2(v.Key);
         superelev.Grp = count.ToString();
         superelev.LeftOutsideSlode = v.Value[0];
         superelev.RightOutsideSlode = -v.Value[1];

         superelevationList.Add(superelev);

         if (oldStaList.Count != 0) {
            if (Math.Round(oldStaList[0], 3) == Math.Round(v.Key, 3))
            {
               count++;
               oldStaList.RemoveAt(0);
            }
         }
         // 既存の直線始点では終点位置付近でレベルが付かないのを防止
         if (roundNewStaList.Contains(Math.Round(v.Key, 3)) && counter != 1)
         {
            counter = 1;
         }
         else
         {
            counter++;
         }

      }


      {

         // 終点のスーパーエレベーション
         SuperElevationItem EndAlignSelev = new SuperElevationItem();
         EndAlignSelev.Grp = "";
         EndAlignSelev.Desc = "End Alignment";
         EndAlignSelev.Station = convertToStaStringF2(AlignmentEnd);
         if (IsCcw(AlignmentEnd))
         {
            EndAlignSelev.LeftOutsideSlode = -NormalCrown;
            EndAlignSelev.RightOutsideSlode = -NormalCrown;
         }
         else
         {
            EndAlignSelev.LeftOutsideSlode = -NormalCrown;
            EndAlignSelev.RightOutsideSlode = -NormalCrown;
         }
         superelevationList.Add(EndAlignSelev);

         // Civil内に取り込む
         if (superelevationList.Count > 2)
         {
            string tempname = Path.Combine(Path.GetTempPath(), "landxmltemp.csv");

            using (var stream = new StreamWriter(tempname, false, System.Text.Encoding.GetEncoding("shift_jis")))
            {
               stream.WriteLine("Superelevation Region,Station,Description,Smoothing Curve Length,Left Outside Shoulder,Left Outside Lane,Left Inside Lane,Left Inside Shoulder,Right Outside Shoulder,Right Outside Lane,Right Inside Lane,Right Inside Shoulder");
               foreach (SuperElevationItem superelev in superelevationList)
               {
                  stream.WriteLine("{0},{1},{2},0,{3:F2}%,{3:F2}%,0.00%,0.00%,{4:F2}%,{4:F2}%,0.00%,0.00%", superelev.Grp, superelev.Station, superelev.Desc, superelev.LeftOutsideSlode, superelev.RightOutsideSlode);
               }
            }
            using (provider.Transaction.GetObject(alignmentId, OpenMode.ForWrite) as Alignment)
            {
               SuperelevationCurveCollection.ImportSuperelevationDataFromFile(tempname, alignmentId, true);
            }
         }
      }
   }
}
