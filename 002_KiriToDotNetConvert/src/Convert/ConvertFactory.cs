/*
 * Picks the converter class by exact match on TableName, using the three table names that
 * ClsTable.CreateList builds. Any other name throws ArgumentException.
 */
using KiriToDotNetConvert.Cls;
using System;

namespace KiriToDotNetConvert.Convert
{
    public class ConvertFactory
    {
        public AbstractConvert CreateInstance(ClsParameter param)
        {

            switch (param.TableName)
            {
                case "会計科目マスタ":
                    return new ConvKaikeiMaster(param);
                case "会計管理":
                    return new ConvKaikeiKanri(param);
                case "同一通帳管理":
                    return new ConvDouitsutsuchoukanri(param);
                default:
                    throw new ArgumentException();
            }

        }
    }
}
