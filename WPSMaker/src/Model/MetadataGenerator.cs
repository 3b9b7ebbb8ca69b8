/*
 * Builds one default Metadata graph from literal settings alone. Nothing is read from input, and
 * the only loop appends a read-only HeatInput entry to each process. Sixteen parameter groups are
 * appended to metadata.ParameterGroupMetadatas, and the welding processes then pick them by list
 * position, so the group order and the process wiring depend on each other. Several
 * ParameterMetadata objects are held in locals and placed into two or three groups, so those
 * groups share one object per parameter. Process Numbers are also the Names of the thermal
 * efficiency parameters, and that text is the only link between the two lists.
 */
using WPSMaker.Domain;
using System.Linq;

namespace WPSMaker.Model
{
    /// <summary>
    /// Builds the factory default metadata for a new WPS document: print styles, thermal efficiency
    /// per process, header, weld data, footer, heat treatment, layer, pass, the shared parameter
    /// groups and the standard welding processes that refer to them.
    /// </summary>
    public static class MetadataGenerator
    {
        /// <summary>
        /// Every call returns a new, independent graph. The steps run in a fixed order: parameter
        /// groups first, then the processes that point at them by list index, then reference
        /// wiring, then the factory reset.
        /// </summary>
        public static Metadata CreateNewInstance()
        {
            // The style groups go into StyleDataMetadata's own collection, not into
            // metadata.ParameterGroupMetadatas. They therefore do not shift the indexes that the
            // welding processes use further down.
            Metadata metadata = new Metadata();



            #region StyleSettings

            // The style section gets its own holder object. Every style group below is added
            // through metadata.StyleDataMetadata, so this assignment must come before the first of
            // those Add calls.
            metadata.StyleDataMetadata = new StyleSettingsMetadata();

            {
                // "Default" holds the base text style. The later style groups list only the values
                // they set differently for their own area.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "Default" };
                // The group joins the style collection before its parameters are filled. The Add
                // calls that follow write into this same group's ParameterMetadatas, so the
                // finished group still ends up with its four parameters in the order written.
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // The colour is an ARGB hex string: alpha FF, then red, green and blue 00,
                    // which is opaque black.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextForeground",
                                Type = "String",
                                ValueCustomizable = true,
                                FactoryDefaultValues = new object[] { "#FF000000" }.ToList(),
                                DefaultValuesEditable = true
                            };
                    // TextForeground becomes the first of Default's four entries. Its value is a
                    // one-element List<object> holding a string, which matches Type String.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // Each parameter sits in its own brace block so that the local name
                    // parameterMetadata can be declared again. C# forbids a second declaration of
                    // one name in the same scope, but sibling blocks are separate scopes.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextAlignment",
                                Type = "String",
                                ValueCustomizable = true,
                                FactoryDefaultValues = new object[] { "Center" }.ToList(),
                                DefaultValuesEditable = true
                            };
                    // Default's alignment is Center. TableDescription, LeftAlignedTableContent,
                    // NestedTableContent, Designation and Value each list Left, and TableHeader,
                    // TableContent, Title and DocumentDesignation list no TextAlignment.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // Font sizes are Double values. The table groups below lower this to 8.0;
                    // Title raises it to 14.0 and DocumentDesignation to 11.0.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextFontSize",
                                Type = "Double",
                                ValueCustomizable = true,
                                FactoryDefaultValues = new object[] { 10.0 }.ToList(),
                                DefaultValuesEditable = true
                            };
                    // 10.0 is written with a decimal point so that the list holds a boxed double.
                    // Writing 10 would box an Int32 instead, and unboxing that with a (double)
                    // cast throws InvalidCastException, because unboxing needs the exact boxed
                    // type.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // TextPadding appears only in this group; none of the nine later style groups
                    // names it. Its 2.0 is a boxed double, like the font sizes.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextPadding",
                                Type = "Double",
                                ValueCustomizable = true,
                                FactoryDefaultValues = new object[] { 2.0 }.ToList(),
                                DefaultValuesEditable = true
                            };
                    // After this Add, Default holds TextForeground, TextAlignment, TextFontSize
                    // and TextPadding, in that order.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            {
                // The table style groups (header, content, description, left-aligned, nested) all
                // use size 8.0. Only some of them also set an alignment.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "TableHeader" };
                // TableHeader holds only a font size. It names no foreground, alignment, padding
                // or weight.
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // This is a fresh object, not a shared one. No style parameter in this region
                    // is placed in two groups, so each 8.0 here is a separate value.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                        {
                            Name = "TextFontSize",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = new object[] { 8.0 }.ToList()
                        };
                    // With this Add the TableHeader group is complete, with 8.0 where Default has
                    // 10.0.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            {
                // TableContent repeats TableHeader's single 8.0 size. As a separate named group
                // with its own objects, it can take other values without changing the header
                // style.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "TableContent" };
                // This is the third style group after Default and TableHeader. The collection
                // keeps the order of these Add calls.
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // Another new instance. The two 8.0 values are distinct objects even though
                    // they are equal.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                        {
                            Name = "TextFontSize",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = new object[] { 8.0 }.ToList()
                        };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            {
                // TableDescription is the first group here that sets both a size and an alignment.
                // It lists the size first.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "TableDescription" };
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // It uses the same 8.0 size as the two table groups before it, boxed as a
                    // double.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextFontSize",
                                Type = "Double",
                                ValueCustomizable = true,
                                DefaultValuesEditable = true,
                                FactoryDefaultValues = new object[] { 8.0 }.ToList()
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // Left appears here where Default lists Center. The text is stored exactly as
                    // written, as a one-element list.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextAlignment",
                                Type = "String",
                                ValueCustomizable = true,
                                DefaultValuesEditable = true,
                                FactoryDefaultValues = new object[] { "Left" }.ToList()
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            {
                // Its content matches TableDescription (Left, 8.0), but it is a separate group, so
                // each can be changed on its own.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "LeftAlignedTableContent" };
                // LeftAlignedTableContent is the fifth style group. It holds the same two values
                // as TableDescription but in the reverse list order, alignment first.
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // "Left" has the same spelling and case as in the other groups. As a string,
                    // "left" would be a different value.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                        {
                            Name = "TextAlignment",
                            Type = "String",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = new object[] { "Left" }.ToList()
                        };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // FactoryDefaultValues is written before DefaultValuesEditable in this
                    // initializer. Both are still set, so the flags match the other size entries.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                        {
                            Name = "TextFontSize",
                            Type = "Double",
                            ValueCustomizable = true,
                            FactoryDefaultValues = new object[] { 8.0 }.ToList(),
                            DefaultValuesEditable = true
                        };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            {
                // NestedTableContent is the sixth style group. It has the same two values as
                // TableDescription, in the same size-then-alignment order.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "NestedTableContent" };
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // 8.0 is boxed as a double, matching Type Double.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextFontSize",
                                Type = "Double",
                                ValueCustomizable = true,
                                DefaultValuesEditable = true,
                                FactoryDefaultValues = new object[] { 8.0 }.ToList()
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // Left alignment is the second and last parameter of this group.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                        {
                            Name = "TextAlignment",
                            Type = "String",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = new object[] { "Left" }.ToList()
                        };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            {
                // Designation uses Left at Default's size of 10.0. A head parameter further down
                // also has the Name Designation, but the two are in different collections.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "Designation" };
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // Alignment comes first, then size, the same order as LeftAlignedTableContent.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextAlignment",
                                Type = "String",
                                ValueCustomizable = true,
                                DefaultValuesEditable = true,
                                FactoryDefaultValues = new object[] { "Left" }.ToList()
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // 10.0 equals the Default size, yet it is listed here again, so this group
                    // carries a size value of its own.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "TextFontSize",
                                Type = "Double",
                                ValueCustomizable = true,
                                FactoryDefaultValues = new object[] { 10.0 }.ToList(),
                                DefaultValuesEditable = true
                            };
                    // With this Add the Designation group has two parameters.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            {
                // Value is the eighth style group. With three parameters (weight, alignment and
                // size) it is the largest after Default.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "Value" };
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // The Value group is the only one in this section that sets a font weight.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "TextFontWeight",
                                Type = "String",
                                ValueCustomizable = true,
                                DefaultValuesEditable = true,
                                FactoryDefaultValues = new object[] { "Bold" }.ToList()
                            };
                    // "Bold" is stored as a one-element list of text under Type String.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // The empty parentheses after ParameterMetadata are optional in an object
                    // initializer. With or without them, the parameterless constructor runs before
                    // the properties are set.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "TextAlignment",
                                Type = "String",
                                ValueCustomizable = true,
                                DefaultValuesEditable = true,
                                FactoryDefaultValues = new object[] { "Left" }.ToList()
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }

                {
                    // Value's size of 10.0 matches Designation and Default. The table groups use
                    // 8.0.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                        {
                            Name = "TextFontSize",
                            Type = "Double",
                            ValueCustomizable = true,
                            FactoryDefaultValues = new object[] { 10.0 }.ToList(),
                            DefaultValuesEditable = true
                        };
                    // After this Add the Value group holds weight, alignment and size, in that
                    // order.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            {
                // Title is the ninth style group and the only one with a vertical alignment entry.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "Title" };
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // 14.0 is the largest size in this section. The sizes used across all groups
                    // are 8.0, 10.0, 11.0 and 14.0.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                        {
                            Name = "TextFontSize",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = new object[] { 14.0 }.ToList()
                        };
                    // This is the first of Title's two Add calls. Both sit in one brace block,
                    // unlike the one-parameter-per-block pattern used elsewhere.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // This parameter is added inline without a local variable. The Title group
                    // therefore has two parameters.
                    parameterGroupMetadata.ParameterMetadatas.Add(
                            new ParameterMetadata()
                                {
                                    Name = "TextVerticalAlignment",
                                    Type = "String",
                                    ValueCustomizable = true,
                                    DefaultValuesEditable = true,
                                    FactoryDefaultValues = new object[] { "Center" }.ToList()
                                });
                }
            }
 
            {
                // DocumentDesignation is the tenth and last style group and holds a single size.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "DocumentDesignation" };
                metadata.StyleDataMetadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);

                {
                    // 11.0 lies between Default's 10.0 and Title's 14.0.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "TextFontSize",
                                Type = "Double",
                                ValueCustomizable = true,
                                DefaultValuesEditable = true,
                                FactoryDefaultValues = new object[] { 11.0 }.ToList()
                            };
                    // This Add closes the style region, leaving ten groups in
                    // StyleDataMetadata.ParameterGroupMetadatas.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
            }

            #endregion StyleSettings



            #region ThermalEfficiencySettings

            // Each parameter name here is the Number of a welding process defined at the end of
            // this method. The value is the process's factory default efficiency factor. Processes
            // 311, 312 and 313 have no entry here and no HeatInputFormula.
            ThermalEfficiencySettingsMetadata thermalEfficiencySettingsMetadata = new ThermalEfficiencySettingsMetadata();
            {
                // This uses collection-initializer syntax with no "new". It adds 0.6 to the
                // FactoryDefaultValues list that ParameterMetadata already holds, so the
                // constructor must create that list or this line throws.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "15",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // Entries are appended in ascending process number, 15 first, which is also the
                // order in which the processes are created below. Name and Number are both
                // strings, so they match only when the characters are identical; "015" would not
                // match "15".
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Process 72 gets 1.0. The submerged arc numbers 121 to 125 also get 1.0; the 13x
                // numbers and 111/114 get 0.8; the 14x, 15x numbers and 15 get 0.6.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "72",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {1.0}
                        };
                // Process 72 is the second process created below. With its formula and k = 1.0, U
                // = 30, I = 400, v = 20, the arithmetic is 1.0*30*400/(20*1000) = 0.6.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "111",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.8}
                        };
                // 111 goes with the only process whose formula divides by S*1000 instead of
                // v*1000. With k = 0.8, U = 23, I = 100, t = 50, S = 250, the arithmetic is
                // 0.8*23*100*50/(250*1000) = 0.368.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "114",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.8}
                        };
                // 114 shares 0.8 with 111 and the 13x numbers. With k = 0.8, U = 25, I = 200, v =
                // 20, the formula gives 0.8*25*200/(20*1000) = 0.2.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "121",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {1.0}
                        };
                // This is the first of the five submerged arc entries, all 1.0. With k = 1.0, U =
                // 32, I = 600, v = 60, the formula gives 1.0*32*600/(60*1000) = 0.32.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "122",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {1.0}
                        };
                // 122 also gets 1.0. Each entry is its own ParameterMetadata, so a later change to
                // one of the five leaves the others as they are.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "123",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {1.0}
                        };
                // 123's entry has the same shape as its neighbours, a single 1.0, even though its
                // process uses the multi-electrode group.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "124",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {1.0}
                        };
                // 124 at 1.0 is the fourth of five consecutive 1.0 entries.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "125",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {1.0}
                        };
                // 125 closes the 1.0 run. Six entries in this list use 1.0: 72 and 121 to 125.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "131",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.8}
                        };
                // 131 starts the 0.8 run of the 13x numbers. With k = 0.8, U = 22, I = 180, v =
                // 30, the formula gives 0.8*22*180/(30*1000) = 0.1056.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "135",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.8}
                        };
                // 135 at 0.8. Seven entries in this list use 0.8: 111, 114, 131, 135, 136, 137 and
                // 138.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "136",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.8}
                        };
                // 136 at 0.8. There are no entries for 132, 133 or 134, and the process list has
                // none of those numbers either.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "137",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.8}
                        };
                // 137 at 0.8, the fourth of the five 13x entries.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "138",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.8}
                        };
                // 138 ends the 0.8 run. The next entry drops to 0.6.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "141",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 141 starts the 0.6 run. With k = 0.6, U = 12, I = 150, v = 10, the formula gives
                // 0.6*12*150/(10*1000) = 0.108.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "142",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 142 gets 0.6 like the other TIG numbers, although its process has no FillerMetal
                // reference. This list takes no account of which groups a process uses.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "143",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 143 at 0.6.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "145",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 145 follows 143 directly. There is no 144 entry and no 144 process.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "146",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 146 at 0.6.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "147",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 147 at 0.6 is the last of the six TIG entries: 141, 142, 143, 145, 146 and 147.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "151",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 151 starts the 15x plasma entries, all 0.6 like 15 itself.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "153",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 153 follows 151. Neither list has a 152.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "154",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 154 at 0.6.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "155",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = {0.6}
                        };
                // 155 is the 24th and last entry. Eleven entries use 0.6: 15, the six TIG numbers
                // and the four 15x plasma numbers.
                thermalEfficiencySettingsMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            // This is assigned only after all entries are added. Anything reading
            // ThermalEfficiencyMetadata therefore sees the complete list.
            metadata.ThermalEfficiencyMetadata = thermalEfficiencySettingsMetadata;

            #endregion ThermalEfficiencySettings



            #region HeadDataMetadata

            // Head parameters are collected in this local and attached to metadata only at the end
            // of the region, the same pattern as the thermal settings.
            HeadDataMetadata headDataMetadata = new HeadDataMetadata();
            
            {
                // A default that is a key-like word with no spaces, like the other presets in this
                // file, is used as given.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "WPSDocumentTitle",
                            Type = "String",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = new object[] {"WeldingProcedureSpecification"}.ToList()
                        };
                // This is the first head entry. Its default is a one-element list holding the
                // title key.
                headDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // DefaultValuesEditable is not set here, unlike WPSDocumentTitle and WPSNumber.
                // Only those two entries in this section set it.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "Designation",
                            Type = "String",
                            ValueCustomizable = true,
                            FactoryDefaultValues = new object[] {"Designation"}.ToList()
                        };
                // Its default text is the same word as its own Name, "Designation".
                headDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // The factory default is one empty string, not an empty list. The value list
                // therefore has one element.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "WPSNumber",
                            Type = "String",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                            FactoryDefaultValues = new object[] {""}.ToList()
                        };
                // As Type String, an entry such as "007" is kept character for character, leading
                // zeros included.
                headDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // The revision starts at the integer 1. It is an Integer, unlike the String fields
                // around it.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "Revision",
                            Type = "Integer",
                            ValueCustomizable = true,
                            FactoryDefaultValues = new object[] {1}.ToList()
                        };
                // 1 is written without a decimal point, so the list holds a boxed Int32, matching
                // Type Integer. Writing 1.0 would box a double instead.
                headDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            // From here the head section holds four parameters: WPSDocumentTitle, Designation,
            // WPSNumber and Revision, in that order.
            metadata.HeadDataMetadata = headDataMetadata;

            #endregion HeadDataMetadata



            #region WeldDataMetadata

            // Twenty parameters are added to this local before it is attached. Two of them share
            // the Name WeldingProcess.
            WeldDataMetadata weldDataMetadata = new WeldDataMetadata();

            {
                // CustomTextField1 to CustomTextField8 are generic slots. Only their labels
                // differ: FactoryDefaultCustomLabel supplies the starting label, and
                // CustomLabelEditable and DefaultCustomLabelEditable let users rename it. The Name
                // is the fixed key.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "CustomTextField1",
                            Type = "String",
                            ValueCustomizable = true,
                            CustomLabelEditable = true,
                            DefaultCustomLabelEditable = true,
                            FactoryDefaultCustomLabel = "City"
                        };
                // None of the eight custom text fields sets FactoryDefaultValues. Only the label
                // is preset.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "CustomTextField2",
                            Type = "String",
                            ValueCustomizable = true,
                            CustomLabelEditable = true,
                            DefaultCustomLabelEditable = true,
                            FactoryDefaultCustomLabel = "WparNumber"
                        };
                // Field 2's label is a one-word key without spaces, the same style as the value
                // presets.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "CustomTextField3",
                            Type = "String",
                            ValueCustomizable = true,
                            CustomLabelEditable = true,
                            DefaultCustomLabelEditable = true,
                            FactoryDefaultCustomLabel = "QualificationOfWelder"
                        };
                // This is the third custom field. Fields 4 to 8 come after WeldingProcess and
                // MaterialSeamType, so the numbered fields are not contiguous in the list.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // This WeldingProcess entry is ReadOnly. A second entry with the same Name and
                // ValueCustomizable is added further down. Any lookup by name in
                // WeldDataMetadata.ParameterMetadatas will meet both.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "WeldingProcess",
                            Type = "String",
                            ReadOnly = true,
                        };
                // This is the fourth entry overall. It sets ReadOnly and not ValueCustomizable,
                // the reverse of the second WeldingProcess entry at position 11.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "MaterialSeamType",
                            Type = "String",
                            ValueCustomizable = true,
                        };
                // MaterialSeamType is free String text with ValueCustomizable and no presets or
                // unit. The trailing comma inside the initializer is legal C#.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // The label text is used exactly as spelled here. Changing it changes the factory
                // label users see.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "CustomTextField4",
                            Type = "String",
                            ValueCustomizable = true,
                            CustomLabelEditable = true,
                            DefaultCustomLabelEditable = true,
                            FactoryDefaultCustomLabel = "Costumer"
                        };
                // Field 4 is the sixth entry, because positions 4 and 5 hold WeldingProcess and
                // MaterialSeamType.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "CustomTextField5",
                            Type = "String",
                            ValueCustomizable = true,
                            CustomLabelEditable = true,
                            DefaultCustomLabelEditable = true,
                            FactoryDefaultCustomLabel = "SupervisorName"
                        };
                // Field 5 is the seventh entry, with the same flags as the other custom fields.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "CustomTextField6",
                            Type = "String",
                            ValueCustomizable = true,
                            CustomLabelEditable = true,
                            DefaultCustomLabelEditable = true,
                            FactoryDefaultCustomLabel = "ItemNumber"
                        };
                // Field 6 is the eighth entry. Like the others, it has CustomLabelEditable set.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "CustomTextField7",
                            Type = "String",
                            ValueCustomizable = true,
                            CustomLabelEditable = true,
                            DefaultCustomLabelEditable = true,
                            FactoryDefaultCustomLabel = "Drawing"
                        };
                // Field 7 is the ninth entry.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "CustomTextField8",
                            Type = "String",
                            ValueCustomizable = true,
                            CustomLabelEditable = true,
                            DefaultCustomLabelEditable = true,
                            FactoryDefaultCustomLabel = "Examiner"
                        };
                // Field 8 is the last custom field and the tenth entry.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // This has the same Name as the ReadOnly WeldingProcess entry above, but different
                // flags. Both are kept in list order.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "WeldingProcess",
                            Type = "String",
                            ValueCustomizable = true
                        };
                // This is the eleventh entry. A search that stops at the first match on Name
                // "WeldingProcess" finds the ReadOnly entry at position 4, not this one.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // ValuePresents is the list of suggested values offered for this parameter. The
                // order of the Add calls is the order in which they appear.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "PreparationCleaning",
                            Type = "String",
                            ValueCustomizable = true,
                        };
                // None is the first preset. Ten are added in total, so the list runs from index 0
                // (None) to index 9 (WaterjetCutting).
                parameterMetadata.ValuePresents.Add("None");
                parameterMetadata.ValuePresents.Add("GasCutting");
                parameterMetadata.ValuePresents.Add("Pickling");
                parameterMetadata.ValuePresents.Add("Brushing");
                parameterMetadata.ValuePresents.Add("ChemicalCleaning");
                parameterMetadata.ValuePresents.Add("LaserCutting");
                parameterMetadata.ValuePresents.Add("Machining");
                parameterMetadata.ValuePresents.Add("PlasmaCutting");
                parameterMetadata.ValuePresents.Add("Grinding");
                // This is the last preset. A new one added after this line would go in at index 10
                // without moving the existing ones.
                parameterMetadata.ValuePresents.Add("WaterjetCutting");
                // PreparationCleaning becomes the twelfth weld data entry.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // The name "RootPassPreperation" is used as it stands. Code that looks it up by
                // name must match this spelling.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "RootPassPreperation",
                            Type = "String",
                            ValueCustomizable = true
                        };
                // Six presets follow, None first again. Brushing, ChemicalCleaning, Machining and
                // Grinding also appear in PreparationCleaning, but the two preset lists are
                // separate collections.
                parameterMetadata.ValuePresents.Add("None");
                parameterMetadata.ValuePresents.Add("Brushing");
                parameterMetadata.ValuePresents.Add("ChemicalCleaning");
                parameterMetadata.ValuePresents.Add("Shaping");
                parameterMetadata.ValuePresents.Add("Machining");
                parameterMetadata.ValuePresents.Add("Grinding");
                // RootPassPreperation becomes the thirteenth entry. Its presets run from None at
                // index 0 to Grinding at index 5.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Interval = true marks a value that can be given as a range. Here the value is a
                // String with millimetres as the default unit.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "PlateThickness",
                            Type = "String",
                            ValueCustomizable = true,
                            Interval = true,
                            DefaultUnit = "MM"
                        };
                // Type is String even though Interval is set, unlike WeldingCurrent further down,
                // which pairs Interval with Double.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Type is Boolean, with no ValueCustomizable and no default value.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "PlateThicknessFromSketch",
                            Type = "Boolean",
                        };
                // This is the fifteenth entry, directly after PlateThickness. It has no unit,
                // presets or customization flags.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Like PlateThickness, a free text range in millimetres (document version 2.2.0).
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "OutsideDiameter",
                            Type = "String",
                            ValueCustomizable = true,
                            Interval = true,
                            DefaultUnit = "MM"
                        };
                // OutsideDiameter has the same flags as PlateThickness: String, Interval and MM.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Preheat is a single String value in Celsius, without Interval.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "PreheatTemperature",
                            Type = "String",
                            ValueCustomizable = true,
                            DefaultUnit = "Celsius"
                        };
                // PreheatTemperature becomes the seventeenth entry.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // It has the same flags as PreheatTemperature: String, Celsius and no Interval.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "IntermediatePassTemperature",
                            Type = "String",
                            ValueCustomizable = true,
                            DefaultUnit = "Celsius"
                        };
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Type "Metal" is a domain type, not a primitive. BaseMetal1 and BaseMetal2 are
                // two separate parameters of the same type.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "BaseMetal1",
                            Type = "Metal",
                            ValueCustomizable = true
                        };
                // BaseMetal1 becomes the nineteenth entry. The FillerMetal parameter in group
                // index 0 also uses Type "Metal".
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // This is a separate object from BaseMetal1 with identical flags.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "BaseMetal2",
                            Type = "Metal",
                            ValueCustomizable = true
                        };
                // BaseMetal2 is the twentieth and last weld data entry.
                weldDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            // The section is attached after all twenty entries, so it is complete when assigned.
            metadata.WeldDataMetadata = weldDataMetadata;

            #endregion WeldDataMetadata




            #region FootDataMetadata

            // Six footer parameters are added, alternating signature and date.
            FootDataMetadata footDataMetadata = new FootDataMetadata();

            {
                // The footer holds three signature and date pairs (created, approved, released).
                // None of them has a factory default value.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "FooterCreatedSignature",
                            Type="String",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                        };
                // All six footer entries set both ValueCustomizable and DefaultValuesEditable, and
                // none sets FactoryDefaultValues.
                footDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Type "Date" has no factory default. Whatever ResetToFactoryDefaults does with an
                // empty default list applies here.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "FooterCreatedDate",
                            Type = "Date",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                        };
                // This is the second footer entry. Dates use Type Date, while signatures are
                // String.
                footDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // The approved pair follows the created pair, with the same flags.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "FooterApprovedSignature",
                            Type = "String",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                        };
                footDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Type Date again, with no default value set.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "FooterApprovedDate",
                            Type = "Date",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                        };
                footDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // The released pair closes the footer.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "FooterReleasedSignature",
                            Type = "String",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                        };
                footDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "FooterReleasedDate",
                            Type = "Date",
                            ValueCustomizable = true,
                            DefaultValuesEditable = true,
                        };
                // This is the sixth and last footer entry.
                footDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            // The footer is attached with six entries, ordered created, approved, released.
            metadata.FootDataMetadata = footDataMetadata;

            #endregion FootDataMetadata




            #region HeatTreatmentDataMetadata

            // Seven parameters describe heat treatment: two preset lists, a rate, a temperature, a
            // time, a cooling method and a cooling rate.
            HeatTreatmentDataMetadata heatTreatmentDataMetadata = new HeatTreatmentDataMetadata();

            {
                // "NoHeatTreatment" is the first preset, so it comes first in the offered list.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "ProcessType",
                            Type = "String",
                            ValueCustomizable = true,
                        };
                // Six presets follow, with NoHeatTreatment at index 0 and
                // StressRelieveHeatTreatment at index 5.
                parameterMetadata.ValuePresents.Add("NoHeatTreatment");
                parameterMetadata.ValuePresents.Add("Annealing");
                parameterMetadata.ValuePresents.Add("Homogenizing");
                parameterMetadata.ValuePresents.Add("CoarseGrainAnnealing");
                parameterMetadata.ValuePresents.Add("Normalizing");
                // This is the last of the six presets. Presets are plain strings, so the spelling
                // is stored exactly as written.
                parameterMetadata.ValuePresents.Add("StressRelieveHeatTreatment");
                // ProcessType is the first heat treatment parameter.
                heatTreatmentDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // HeatingMethod has four presets and no unit.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "HeatingMethod",
                            Type = "String",
                            ValueCustomizable = true,
                        };
                // Flame is at index 0 of the four presets and Oven at index 3.
                parameterMetadata.ValuePresents.Add("Flame");
                parameterMetadata.ValuePresents.Add("Resistance");
                parameterMetadata.ValuePresents.Add("Inductive");
                parameterMetadata.ValuePresents.Add("Oven");
                // HeatingMethod becomes the second heat treatment parameter.
                heatTreatmentDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // UnitCustomizable with UnitPresents offers a choice of units instead of one
                // DefaultUnit. This parameter sets no DefaultUnit.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "HeatingRate",
                            Type = "Double",
                            ValueCustomizable = true,
                            UnitCustomizable = true
                        };
                // KPerMin is added first, so it is at index 0 of UnitPresents, with KPerH at index
                // 1. CoolingRate gets the same two units in its own separate list.
                parameterMetadata.UnitPresents.Add("KPerMin");
                parameterMetadata.UnitPresents.Add("KPerH");
                // HeatingRate is Double, unlike the String preset parameters before it.
                heatTreatmentDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // It has a single fixed unit, unlike the rate and time parameters around it, which
                // use a unit choice.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "HoldTemperature",
                            Type = "Double",
                            ValueCustomizable = true,
                            DefaultUnit = "Celsius"
                        };
                // HoldTemperature is the fourth heat treatment parameter and the only one in this
                // section with a DefaultUnit.
                heatTreatmentDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Hours are listed before minutes, so "H" is the first unit offered.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "HoldTime",
                            Type = "Double",
                            ValueCustomizable = true,
                            UnitCustomizable = true

                        };
                // H goes in at index 0 and Min at index 1.
                parameterMetadata.UnitPresents.Add("H");
                parameterMetadata.UnitPresents.Add("Min");
                // HoldTime becomes the fifth parameter. The blank line inside its initializer has
                // no effect.
                heatTreatmentDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // "Oven" also appears among the HeatingMethod presets. The two lists are separate.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "CoolingMethod",
                            Type = "String",
                            ValueCustomizable = true
                        };
                // Three cooling presets follow, with CoolingUnderSand at index 0.
                parameterMetadata.ValuePresents.Add("CoolingUnderSand");
                parameterMetadata.ValuePresents.Add("CoolingUnderFibreGlass");
                // This "Oven" is a separate list element from the one in HeatingMethod, so
                // changing one list leaves the other as it is.
                parameterMetadata.ValuePresents.Add("Oven");
                // CoolingMethod becomes the sixth parameter.
                heatTreatmentDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // CoolingRate matches HeatingRate: Double, ValueCustomizable, UnitCustomizable,
                // and the same two units in the same order.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "CoolingRate",
                            Type = "Double",
                            ValueCustomizable = true,
                            UnitCustomizable = true
                        };
                parameterMetadata.UnitPresents.Add("KPerMin");
                parameterMetadata.UnitPresents.Add("KPerH");
                // CoolingRate is the seventh and last heat treatment parameter.
                heatTreatmentDataMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            // The property is called HeatTreatmentMetadata, while the local's type is
            // HeatTreatmentDataMetadata. It receives seven parameters.
            metadata.HeatTreatmentMetadata = heatTreatmentDataMetadata;

            #endregion HeatTreatmentDataMetadata



            #region LayerMetadata

            // LayerMetadata describes one layer of the weld. Its parameters are added in display
            // order.
            LayerMetadata layerMetadata = new LayerMetadata();

            {
                // This is the first layer parameter. Five presets follow.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "LayerType",
                            Type = "String",
                            ValueCustomizable = true
                        };
                // RootPass sits at index 0, and the list runs to BufferPass at index 4.
                parameterMetadata.ValuePresents.Add("RootPass");
                parameterMetadata.ValuePresents.Add("FillPass");
                parameterMetadata.ValuePresents.Add("CoverPass");
                parameterMetadata.ValuePresents.Add("SealingRun");
                parameterMetadata.ValuePresents.Add("BufferPass");
                // LayerType is the first of four layer parameters.
                layerMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // WeavingType has just two presets.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "WeavingType",
                            Type = "String",
                            ValueCustomizable = true
                        };
                // StringerPass goes in at index 0 and WeavingPass at index 1.
                parameterMetadata.ValuePresents.Add("StringerPass");
                parameterMetadata.ValuePresents.Add("WeavingPass");
                // WeavingType becomes the second layer parameter.
                layerMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // Type "Position" with MultipleSelection lets one layer carry several welding
                // positions. No ValueCustomizable is set.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "WeldingPositions",
                            Type = "Position",
                            MultipleSelection = true,
                        };
                // This is the third layer parameter and the only one in this method with
                // MultipleSelection set.
                layerMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            {
                // This is an Integer range (Interval), so it can cover a span of pass numbers.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata
                        {
                            Name = "TestPassNumber",
                            Type = "Integer",
                            ValueCustomizable = true,
                            Interval = true,
                        };
                // TestPassNumber is the fourth and last layer parameter. The trailing comma in its
                // initializer is legal C#.
                layerMetadata.ParameterMetadatas.Add(parameterMetadata);
            }

            // The layer section is attached with four parameters.
            metadata.LayerMetadata = layerMetadata;

            #endregion LayerMetadata



            #region PassMetadata

            // This holds only a pass Number, which is an Integer range.
            PassMetadata passMetadata = new PassMetadata();

            {
                // Number has the same flags as TestPassNumber on the layer: Integer,
                // ValueCustomizable and Interval.
                ParameterMetadata parameterMetadata =
                    new ParameterMetadata()
                        {
                            Name = "Number",
                            Type = "Integer",
                            ValueCustomizable = true,
                            Interval = true,
                        };
                // Number is the pass section's single parameter.
                passMetadata.ParameterMetadatas.Add(parameterMetadata);
            }
            // The pass section is the last per-section metadata. From here on, parameters go into
            // the shared groups that processes refer to.
            metadata.PassMetadata = passMetadata;

            #endregion PassMetadata



            #region FillerMetal

            {
                // This first group added to metadata.ParameterGroupMetadatas becomes index 0.
                // Every process except 142 refers to index 0. Inserting any group before it shifts
                // all the indexes below.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "FillerMetal" };
                {
                    // This parameter uses Type Metal, the same type as BaseMetal1 and BaseMetal2
                    // in the weld data.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "FillerMetal",
                                Type = "Metal",
                                ValueCustomizable = true
                            };
                    // This is the first of four parameters. The group and this parameter share the
                    // Name FillerMetal.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // Diameter is a single String value in MM, without Interval.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "Diameter",
                                Type = "String",
                                ValueCustomizable = true,
                                DefaultUnit = "MM"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // Manufacturer is free String text.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "Manufacturer",
                                Type = "String",
                                ValueCustomizable = true
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // The Name is Brandname, while SAWFlux uses FluxTradename. Lookups must use
                    // each exact Name.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "Brandname",
                                Type = "String",
                                ValueCustomizable = true
                            };
                    // This is the fourth and last parameter. The group is not yet in
                    // metadata.ParameterGroupMetadatas at this point.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // The group is added only after its parameters are filled, so index 0 is fixed at
                // this point.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion FillerMetal


            #region ElectricalParameters

            // These locals hold ParameterMetadata instances that are reused by later groups. The
            // same object then sits in several groups, so a change made through one group shows in
            // every group that holds it.
            ParameterMetadata currentPolarityMetadata;
            // weldingCurrentMetadata ends up in groups 1, 2 and 3.
            ParameterMetadata weldingCurrentMetadata;
            // weldingVoltageMetadata is also listed by groups 1, 2 and 3.
            ParameterMetadata weldingVoltageMetadata;
            // travelSpeedMetadata goes into groups 1 and 2 only.
            ParameterMetadata travelSpeedMetadata;
            // wireFeedSpeedMetadata is listed by groups 1, 2 and 3.
            ParameterMetadata wireFeedSpeedMetadata;
                
            {
                // This is index 1, the single-electrode electrical parameters.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "ElectricalParameters" };
                {
                    // CurrentPolarity has three presets and no unit.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "CurrentPolarity",
                                Type = "String",
                                ValueCustomizable = true
                            };
                    // DCPositive is at index 0, DCNegative at 1 and AC at 2.
                    parameterMetadata.ValuePresents.Add("DCPositive");
                    parameterMetadata.ValuePresents.Add("DCNegative");
                    parameterMetadata.ValuePresents.Add("AC");
                    // The object is added to index 1 first and then captured. Groups 2 and 3
                    // receive this very object later.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // This keeps the same instance for the multi-electrode and manual groups
                    // below.
                    currentPolarityMetadata = parameterMetadata;
                }
                {
                    // Interval with unit A allows a current range. An example is 180 to 220 A.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "WeldingCurrent",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "A"
                            };
                    // WeldingCurrent becomes the second parameter of group 1.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // It is captured after the Add so that groups 2 and 3 can list this same
                    // object.
                    weldingCurrentMetadata = parameterMetadata;
                }
                {
                    // The voltage range is in V, with the same flags as the current.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "WeldingVoltage",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "V"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // Captured for groups 2 and 3.
                    weldingVoltageMetadata = parameterMetadata;
                }
                {
                    // Travel speed and wire feed speed both default to centimetres per minute.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "TravelSpeed",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "CmPerMin"
                            };
                    // TravelSpeed becomes the fourth parameter of group 1.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // Captured for group 2 only. Group 3 does not list it.
                    travelSpeedMetadata = parameterMetadata;
                }
                {
                    // This has the same flags and unit as TravelSpeed but is a separate object.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "WireFeedSpeed",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "CmPerMin"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // This is the last capture. All five locals now hold objects before any later
                    // group reads them.
                    wireFeedSpeedMetadata = parameterMetadata;
                }
                // It must be added after all five captures above. Otherwise the locals would be
                // unassigned when the next groups read them, and the compiler rejects that.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            {
                // This is index 2. It has the same Name as index 1 but
                // Multiplicity.InListComplete. Only process 123 (multiple wire SAW) refers to it.
                // The two groups cannot be told apart by name.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata
                                                                    {
                                                                        Name =
                                                                            "ElectricalParameters",
                                                                        Multiplicity
                                                                            =
                                                                            Multiplicity.InListComplete
                                                                    };
                {
                    // ElectrodeNumber is the only parameter new to this group. It comes first, and
                    // the next five are the shared instances from index 1.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "ElectrodeNumber",
                                Type = "Integer",
                                ValueCustomizable = true,
                                Interval = true,
                            };
                    // ElectrodeNumber has the same flags as TestPassNumber and the pass Number:
                    // Integer, ValueCustomizable and Interval.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // These are shared objects, not copies. Editing a default on one of them changes
                // it in index 1, index 2 and index 3 at the same time.
                parameterGroupMetadata.ParameterMetadatas.Add(currentPolarityMetadata);
                // Group 2 keeps group 1's order after ElectrodeNumber: polarity, current, voltage,
                // travel speed, wire feed.
                parameterGroupMetadata.ParameterMetadatas.Add(weldingCurrentMetadata);
                parameterGroupMetadata.ParameterMetadatas.Add(weldingVoltageMetadata);
                // Besides group 1, group 2 is the only group that lists this TravelSpeed object.
                parameterGroupMetadata.ParameterMetadatas.Add(travelSpeedMetadata);
                // After this Add, group 2 holds six parameters, five of them shared.
                parameterGroupMetadata.ParameterMetadatas.Add(wireFeedSpeedMetadata);
                // This Add makes it index 2, directly after the plain ElectricalParameters at
                // index 1. Process 123's reference to [2] depends on this position.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            {
                // This is index 3, used only by process 111. The shared parameters are added in a
                // different order from index 1, with current first and polarity third. That order
                // is the order this group lists them in.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata {Name = "ManualElectricalParameters"};
                // TravelSpeed is left out of this group, while RunoutLength and BurnoffTime are
                // added. These fit process 111's formula, which uses t and S instead of v.
                parameterGroupMetadata.ParameterMetadatas.Add(weldingCurrentMetadata);
                // Voltage comes second, so this group does not follow the order of the captures.
                parameterGroupMetadata.ParameterMetadatas.Add(weldingVoltageMetadata);
                // Polarity is third in this group, after current and voltage.
                parameterGroupMetadata.ParameterMetadatas.Add(currentPolarityMetadata);
                // WireFeedSpeed is fourth. RunoutLength and BurnoffTime follow, for six in total.
                parameterGroupMetadata.ParameterMetadatas.Add(wireFeedSpeedMetadata);
                {
                    // RunoutLength and BurnoffTime are the only parameters unique to this group.
                    // They are in millimetres and seconds.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "RunoutLength",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "MM"
                            };
                    // RunoutLength is the fifth parameter, a range in MM.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // This object is created fresh for this group, like RunoutLength.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "BurnoffTime",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "S"
                            };
                    // BurnoffTime is the sixth and last parameter, a range in S.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This Add makes it index 3, the group process 111 refers to in place of index 1.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion ElectricalParameters



            #region ShieldingGas

            // These three shielding-gas instances are reused as they are by the purging-gas group.
            ParameterMetadata gasFlowMetadata;
            // preflowTimeMetadata is also listed by PurgingGas.
            ParameterMetadata preflowTimeMetadata;
            // postflowTimeMetadata is also listed by PurgingGas.
            ParameterMetadata postflowTimeMetadata;

            {
                // This is index 4. It is referenced by the plasma, MIG/MAG, flux-cored and TIG
                // processes.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "ShieldingGas" };
                {
                    // Type "Gas" is a domain type for the gas selection.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "ShieldingGas",
                                Type = "Gas",
                                ValueCustomizable = true
                            };
                    // ShieldingGas is the one parameter in this group that PurgingGas does not
                    // reuse.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // Gas flow is a range in litres per minute, for example 10 to 14 L/min.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "GasFlow",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "LPerMin"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // Captured after the Add, for reuse in group 5.
                    gasFlowMetadata = parameterMetadata;
                }
                {
                    // Preflow and postflow times are single values in seconds, not ranges.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PreflowTime",
                                Type = "Double",
                                ValueCustomizable = true,
                                DefaultUnit = "S"
                            };
                    // PreflowTime becomes the third parameter of group 4.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // Captured for group 5.
                    preflowTimeMetadata = parameterMetadata;
                }
                {
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PostflowTime",
                                Type = "Double",
                                ValueCustomizable = true,
                                DefaultUnit = "S"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // Captured for group 5. All three shared gas locals are now assigned.
                    postflowTimeMetadata = parameterMetadata;
                }
                // This Add makes it index 4. Processes 15, 131 to 138, 141 to 147 and 151 to 155
                // reference it.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion ShieldingGas



            #region PurgingGas

            {
                // This is index 5. Only PurgingGas is new here. Flow, preflow and postflow are the
                // same objects as in ShieldingGas, so a default set for shielding gas flow is also
                // the purging gas flow default.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "PurgingGas" };
                {
                    // PurgingGas uses Type Gas, like ShieldingGas and PlasmaGas.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PurgingGas",
                                Type = "Gas",
                                ValueCustomizable = true
                            };
                    // This is the first of four entries. The three added after it are shared.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This is the same object as GasFlow in group 4.
                parameterGroupMetadata.ParameterMetadatas.Add(gasFlowMetadata);
                // The same PreflowTime object as in group 4.
                parameterGroupMetadata.ParameterMetadatas.Add(preflowTimeMetadata);
                // The same PostflowTime object as in group 4.
                parameterGroupMetadata.ParameterMetadatas.Add(postflowTimeMetadata);
                // This Add makes it index 5. Processes 15, 111, 114, the 13x, the 14x and the 15x
                // processes reference it, and 72, the 12x and the 31x processes do not.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion PurgingGas



            #region PlasmaGas

            {
                // This is index 6. It is referenced only by the plasma processes 15, 151, 153, 154
                // and 155.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "PlasmaGas" };
                {
                    // PlasmaGas is the third parameter in this method with Type Gas.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PlasmaGas",
                                Type = "Gas",
                                ValueCustomizable = true
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // The flow rate has the same unit and Interval flag as GasFlow in group 4, but
                    // it is a separate object.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PlasmaGasFlowRate",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "LPerMin"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // SizeOfPlasmaGasNozzle has the same flags as DiameterOfGasNozzle in group 8:
                    // Double, Interval and MM. It is not the shared nozzle object.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "SizeOfPlasmaGasNozzle",
                                Type = "Double",
                                Interval = true,
                                ValueCustomizable = true,
                                DefaultUnit = "MM"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This Add makes it index 6, with three parameters.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion PlasmaGas



            #region WIG/PlasmaCurrentProcess

            {
                // This is index 7, the current profile for TIG and plasma: start current, upslope,
                // downslope and end current.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "WIGPlasmaCurrentProcess" };
                {
                    // StartCurrent is a range in A, like WeldingCurrent, but a separate object.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "StartCurrent",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "A"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // The slope times are single values in seconds, while the start and end
                    // currents are ranges in amperes.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "Upslope",
                                Type = "Double",
                                ValueCustomizable = true,
                                DefaultUnit = "S"
                            };
                    // Upslope becomes the second of the four entries.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "Downslope",
                                Type = "Double",
                                ValueCustomizable = true,
                                DefaultUnit = "S"
                            };
                    // Downslope becomes the third entry.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // EndCurrent has the same flags as StartCurrent and is a separate object.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "EndCurrent",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "A"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This Add makes it index 7. Process 15, the 14x processes and the 15x processes
                // reference it.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion WIG/PlasmaCurrentProcess



            #region TungstenElectrode

            // The gas nozzle diameter is captured so that GMAWParameters can reuse this same
            // instance.
            ParameterMetadata diameterOfGasNozzleMetadata;

            {
                // This is index 8, referenced by TIG and plasma processes.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "TungstenElectrode" };
                {
                    // ElectrodeDiameter is a single value in MM, without Interval, unlike the
                    // nozzle diameter below.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "ElectrodeDiameter",
                                Type = "Double",
                                ValueCustomizable = true,
                                DefaultUnit = "MM"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // This has no ValueCustomizable and no unit. The value comes from the
                    // TungstenElectrode domain type.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "TypeOfTungstenElectrode",
                                Type = "TungstenElectrode"
                            };
                    // It sets only Name and Type.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // DiameterOfGasNozzle is a Double range in MM. This object later also goes
                    // into GMAWParameters.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata
                            {
                                Name = "DiameterOfGasNozzle",
                                Type = "Double",
                                Interval = true,
                                ValueCustomizable = true,
                                DefaultUnit = "MM"
                            };
                    // This is the third and last parameter of group 8.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // Captured for reuse at the end of GMAWParameters.
                    diameterOfGasNozzleMetadata = parameterMetadata;
                }
                // This Add makes it index 8, referenced by 15, the 14x and the 15x processes.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion TungstenElectrode



            #region PulseParameters

            {
                // This is index 9, the TIG and plasma pulse settings.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "PulseParameters" };
                {
                    // I2 appears on both the pulse current and a pulse width, while I1 appears on
                    // a width only. The names are used as they stand.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PulseCurrentI2",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "A"
                            };
                    // PulseCurrentI2 is a range in A.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // PulseWidthI1 is a range in S.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PulseWidthI1",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "S"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // This has the same flags as PulseWidthI1 and is a separate object.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PulseWidthI2",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "S"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // Frequency is a range in hertz.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "PulseFrequency",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "HZ"
                            };
                    // PulseFrequency becomes the fourth and last pulse parameter.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This Add makes it index 9. The processes that reference 7 and 8 reference it
                // too.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion PulseParameters



            #region Drying

            {
                // This is index 10. It is referenced by 72, 111, 114 and all the 12x processes.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "Drying" };
                {
                    // Drying time is in hours and drying temperature in degrees Celsius. Both are
                    // ranges.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "FluxDryingTime",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "H"
                            };
                    // FluxDryingTime becomes the first of two drying parameters.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "FluxDryingTemperature",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "Celsius"
                            };
                    // FluxDryingTemperature becomes the second and last drying parameter.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This Add makes it index 10. 141 to 147, 15x and 13x do not reference it.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion Drying



            #region SAWFlux

            // The tip-to-work distance instance is reused by GMAWParameters.
            ParameterMetadata sawTipToWorkDistanceMetadata;

            {
                // This is index 11. It is referenced by 72 and the 12x submerged arc processes.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "SAWFlux" };
                {
                    // FluxType is free String text without presets.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "FluxType",
                                Type = "String",
                                ValueCustomizable = true
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // FluxManufacturer is free String text, like Manufacturer in FillerMetal.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "FluxManufacturer",
                                Type = "String",
                                ValueCustomizable = true
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // The Name is FluxTradename. FillerMetal uses Brandname for its matching
                    // field.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "FluxTradename",
                                Type = "String",
                                ValueCustomizable = true
                            };
                    // FluxTradename becomes the third parameter of group 11.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // This parameter is shared: GMAWParameters (index 13) lists the same object,
                    // so its default applies to both groups.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "SAWTipToWorkDistance",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "MM"
                            };
                    // SAWTipToWorkDistance becomes the fourth and last parameter of group 11.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                    // Captured so that GMAWParameters can start with this object.
                    sawTipToWorkDistanceMetadata = parameterMetadata;
                }
                // This Add makes it index 11, referenced by 72 and 121 to 125.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion SAWFlux



            #region MSGPulseParameters

            {
                // This is index 12, used by the 13x processes. Its four slots work like the custom
                // text fields: the label is editable and only the Name is fixed.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "MSGPulseParameters" };
                {
                    // Slot 1's label is ArcLengthCorrection. None of the four slots sets
                    // FactoryDefaultValues.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "MSGPulseParameter1",
                                Type = "String",
                                ValueCustomizable = true,
                                CustomLabelEditable = true,
                                DefaultCustomLabelEditable = true,
                                FactoryDefaultCustomLabel = "ArcLengthCorrection"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // Slot 2's label is PulseHeightCorrection.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "MSGPulseParameter2",
                                Type = "String",
                                ValueCustomizable = true,
                                CustomLabelEditable = true,
                                DefaultCustomLabelEditable = true,
                                FactoryDefaultCustomLabel = "PulseHeightCorrection"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // Slots 3 and 4 start with an empty label. Nothing in this method fills them
                    // in.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "MSGPulseParameter3",
                                Type = "String",
                                ValueCustomizable = true,
                                CustomLabelEditable = true,
                                DefaultCustomLabelEditable = true,
                                FactoryDefaultCustomLabel = ""
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // Slot 4 has the same empty label and flags as slot 3.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "MSGPulseParameter4",
                                Type = "String",
                                ValueCustomizable = true,
                                CustomLabelEditable = true,
                                DefaultCustomLabelEditable = true,
                                FactoryDefaultCustomLabel = ""
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This Add makes it index 12. Processes 131 to 138 reference it.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion MSGPulseParameters



            #region GMAWParameters

            {
                // This is index 13. It begins with the SAW tip-to-work distance instance, not a
                // new one.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "GMAWParameters" };
                // This puts the object from group 11 first in GMAWParameters, so a default set on
                // it shows in both groups.
                parameterGroupMetadata.ParameterMetadatas.Add(sawTipToWorkDistanceMetadata);

                {
                    // DropletTransfer is the only parameter created fresh for this group.
                    ParameterMetadata parameterMetadata = new ParameterMetadata
                                                                {
                                                                    Name = "DropletTransfer",
                                                                    Type = "String",
                                                                    ValueCustomizable = true
                                                                };
                    // Seven presets follow, with DipTransfer at index 0 and ColdArc at index 6.
                    parameterMetadata.ValuePresents.Add("DipTransfer");
                    parameterMetadata.ValuePresents.Add("GlobalTransfer");
                    parameterMetadata.ValuePresents.Add("SprayTransfer");
                    parameterMetadata.ValuePresents.Add("PulsedArc");
                    parameterMetadata.ValuePresents.Add("RotatingArc");
                    parameterMetadata.ValuePresents.Add("ForceArc");
                    parameterMetadata.ValuePresents.Add("ColdArc");
                    // DropletTransfer is added second, between the two shared objects.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This is the same nozzle diameter object as in TungstenElectrode (index 8). GMAW
                // and TIG processes therefore share its value and defaults.
                parameterGroupMetadata.ParameterMetadatas.Add(diameterOfGasNozzleMetadata);
                // This Add makes it index 13, with three parameters, two of them shared. The 13x
                // processes reference it.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion GMAWParameters



            #region GasWelding

            {
                // This is index 14. It is referenced only by the oxy-fuel processes 311, 312 and
                // 313.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "GasWelding" };
                {
                    // OxygenPressure is a range in BAR.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "OxygenPressure",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "BAR"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // FuelGasPressure has the same flags and unit as OxygenPressure.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "FuelGasPressure",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "BAR"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // TorchInsert is free String text.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "TorchInsert",
                                Type = "String",
                                ValueCustomizable = true
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // It has no ValueCustomizable, unlike the other parameters in this group. The
                    // Left and Right presets are its only listed choices.
                    ParameterMetadata parameterMetadata = new ParameterMetadata
                                                              {
                                                                  Name = "WeldingDirection",
                                                                  Type = "String"
                                                              };
                    // Left goes in at index 0 and Right at index 1.
                    parameterMetadata.ValuePresents.Add("Left");
                    parameterMetadata.ValuePresents.Add("Right");
                    // WeldingDirection becomes the fourth and last parameter of group 14.
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This Add makes it index 14, the group the 31x processes reference.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion GasWelding



            #region WeavingParameters

            {
                // This is index 15. No welding process in this method refers to it, so it is
                // reachable only through metadata.ParameterGroupMetadatas.
                ParameterGroupMetadata parameterGroupMetadata = new ParameterGroupMetadata { Name = "WeavingParameters" };
                {
                    // OscillationWidth is a range in MM.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "OscillationWidth",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "MM"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // OscillationFrequency is a range with the unit string 1PerMin.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "OscillationFrequency",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "1PerMin"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // ResidenceTimeLeft is a range in S.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "ResidenceTimeLeft",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "S"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                {
                    // This has the same flags as ResidenceTimeLeft and is a separate object.
                    ParameterMetadata parameterMetadata =
                        new ParameterMetadata()
                            {
                                Name = "ResidenceTimeRight",
                                Type = "Double",
                                ValueCustomizable = true,
                                Interval = true,
                                DefaultUnit = "S"
                            };
                    parameterGroupMetadata.ParameterMetadatas.Add(parameterMetadata);
                }
                // This Add makes it index 15, the sixteenth and last group in
                // metadata.ParameterGroupMetadatas.
                metadata.ParameterGroupMetadatas.Add(parameterGroupMetadata);
            }

            #endregion WeavingParameters



            #region welding processes

            // Each process points at groups by position in metadata.ParameterGroupMetadatas, for
            // example [0] FillerMetal, [1] ElectricalParameters, [4] ShieldingGas. The order in
            // which groups were added above must therefore stay exactly as it is. Number matches a
            // parameter Name in the thermal efficiency settings.
            WeldingProcessMetadata plasmaArcWeldingMetadata = new WeldingProcessMetadata
                                                                  {
                                                                      Number = "15",
                                                                      Name = "PlasmaArcWelding",
                                                                      ShortName = "Plasma",
                                                                      HeatInputFormula = "k*U*I/(v*1000)"
                                                                  };
            // ParameterGroupMetadataReference wraps the group instead of copying its parameters.
            // Process 15 uses indexes 0, 1, 4, 5, 6, 7, 8 and 9.
            plasmaArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1 is the single-electrode ElectricalParameters. Its polarity, current, voltage
            // and wire feed objects also sit in groups 2 and 3.
            plasmaArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // ShieldingGas at index 4. Its flow, preflow and postflow objects are the same ones
            // index 5 lists.
            plasmaArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // PurgingGas at index 5.
            plasmaArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 6, PlasmaGas, is what sets this process and 151 to 155 apart from the TIG
            // family.
            plasmaArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[6]));
            // Index 7 holds the start, slope and end current entries.
            plasmaArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[7]));
            // Index 8 holds the nozzle diameter object that GMAWParameters also lists.
            plasmaArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[8]));
            // Index 9 is PulseParameters, the eighth reference for this process.
            plasmaArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[9]));
            // Process 15 is the first process this method appends, with eight references.
            metadata.WeldingProcessMetadatas.Add(plasmaArcWeldingMetadata);

            // Example for the formula k*U*I/(v*1000): with k = 1.0, U = 30, I = 500 and v = 50,
            // the result is 1.0*30*500/(50*1000) = 0.3.
            WeldingProcessMetadata electroslagWeldingMetadata = new WeldingProcessMetadata
                                                                    {
                                                                        Number = "72",
                                                                        Name = "ElectroslagWelding",
                                                                        ShortName = "Electroslag",
                                                                        HeatInputFormula = "k*U*I/(v*1000)"
                                                                    };
            // Electroslag uses filler, electrical, drying and SAW flux: indexes 0, 1, 10 and 11.
            electroslagWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // The second reference is the single-electrode electrical group.
            electroslagWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 10, Drying.
            electroslagWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[10]));
            // Index 11, SAWFlux. It holds the tip-to-work distance object shared with
            // GMAWParameters.
            electroslagWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[11]));
            // Process 72 is the second process appended. It has four references and none to a gas
            // group.
            metadata.WeldingProcessMetadatas.Add(electroslagWeldingMetadata);

            // This formula replaces travel speed v with t and S. Example: k = 0.8, U = 24, I =
            // 120, t = 60 and S = 300 give 0.8*24*120*60/(300*1000) = 0.4608.
            WeldingProcessMetadata manualMetalArcWeldingMetadata = new WeldingProcessMetadata
                                                                       {
                                                                           Number = "111",
                                                                           Name = "ManualMetalArcWelding",
                                                                           ShortName = "Stick",
                                                                           HeatInputFormula = "k*U*I*t/(S*1000)"
                                                                       };
            // Each reference is a new object, so no two processes share a reference object,
            // although they point at the same group.
            manualMetalArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 3 is ManualElectricalParameters. It holds the RunoutLength and BurnoffTime
            // that the t-based formula needs, and it leaves out TravelSpeed.
            manualMetalArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[3]));
            // 111 refers to PurgingGas at index 5 but not to ShieldingGas at index 4.
            manualMetalArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 10, Drying, is the fourth and last reference.
            manualMetalArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[10]));
            // Process 111 is the third process appended.
            metadata.WeldingProcessMetadatas.Add(manualMetalArcWeldingMetadata);

            // The name "SelfshieldedTurbularCoredArcWelding" is used as it stands.
            WeldingProcessMetadata selfshieldedTurbularCoredArcWeldingMetadata = new WeldingProcessMetadata
                                                                                     {
                                                                                         Number = "114",
                                                                                         Name =
                                                                                             "SelfshieldedTurbularCoredArcWelding",
                                                                                         ShortName =
                                                                                             "Selfshielded",
                                                                                         HeatInputFormula =
                                                                                             "k*U*I/(v*1000)"
                                                                                     };
            // This line adds group 0 straight into this process's own ParameterGroupMetadatas
            // collection, on top of the reference added next. Processes 15, 72, 111, 14x, 15x and
            // 31x do not do this.
            selfshieldedTurbularCoredArcWeldingMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Group 0 is now reachable from this process both through its ParameterGroupMetadatas
            // and through this reference.
            selfshieldedTurbularCoredArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1, not index 3, so this process gets TravelSpeed and no RunoutLength or
            // BurnoffTime.
            selfshieldedTurbularCoredArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Like 111, process 114 refers to PurgingGas at index 5 without ShieldingGas.
            selfshieldedTurbularCoredArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 10, Drying, is the last of four references.
            selfshieldedTurbularCoredArcWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[10]));
            // Process 114 is the fourth process appended.
            metadata.WeldingProcessMetadatas.Add(selfshieldedTurbularCoredArcWeldingMetadata);

            // 121 through 125 share one pattern: group 0 added directly, then references to 0, an
            // electrical group, 10 and 11.
            WeldingProcessMetadata submergedArcWeldingWithOneWireElectrodeMetadata = new WeldingProcessMetadata
                                                                                         {
                                                                                             Number = "121",
                                                                                             Name =
                                                                                                 "SubmergedArcWeldingWithOneWireElectrode",
                                                                                             ShortName =
                                                                                                 "SAW",
                                                                                             HeatInputFormula =
                                                                                                 "k*U*I/(v*1000)"
                                                                                         };
            // This direct Add puts the same FillerMetal group object into this process's own
            // ParameterGroupMetadatas.
            submergedArcWeldingWithOneWireElectrodeMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // A reference to the same group 0 follows the direct Add.
            submergedArcWeldingWithOneWireElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1, single-electrode electrical.
            submergedArcWeldingWithOneWireElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 10, Drying.
            submergedArcWeldingWithOneWireElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[10]));
            // Index 11, SAWFlux.
            submergedArcWeldingWithOneWireElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[11]));
            // Process 121 is the fifth process appended.
            metadata.WeldingProcessMetadatas.Add(submergedArcWeldingWithOneWireElectrodeMetadata);

            // 122 matches 121 in groups and formula. Only Number, Name and ShortName differ.
            WeldingProcessMetadata submergedArcWeldingWithStripElectrodeMetadata = new WeldingProcessMetadata
                                                                                       {
                                                                                           Number = "122",
                                                                                           Name =
                                                                                               "SubmergedArcWeldingWithStripElectrode",
                                                                                           ShortName =
                                                                                               "SAWStrip",
                                                                                           HeatInputFormula =
                                                                                               "k*U*I/(v*1000)"
                                                                                       };
            // The same direct FillerMetal Add as 121.
            submergedArcWeldingWithStripElectrodeMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            submergedArcWeldingWithStripElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1, single-electrode electrical.
            submergedArcWeldingWithStripElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 10, Drying.
            submergedArcWeldingWithStripElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[10]));
            // Index 11, SAWFlux.
            submergedArcWeldingWithStripElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[11]));
            // Process 122 is the sixth process appended.
            metadata.WeldingProcessMetadatas.Add(submergedArcWeldingWithStripElectrodeMetadata);

            // This is the only process that uses index 2, the multi-electrode ElectricalParameters
            // with InListComplete, in place of index 1.
            WeldingProcessMetadata submergedArcWeldingWithMultipleWireElectrodeMetadata = new WeldingProcessMetadata
                                                                                              {
                                                                                                  Number = "123",
                                                                                                  Name =
                                                                                                      "SubmergedArcWeldingWithMultipleWireElectrode",
                                                                                                  ShortName =
                                                                                                      "SAWMultiple",
                                                                                                  HeatInputFormula =
                                                                                                      "k*U*I/(v*1000)"
                                                                                              };
            // The direct FillerMetal Add comes first, as for the other 12x processes.
            submergedArcWeldingWithMultipleWireElectrodeMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            submergedArcWeldingWithMultipleWireElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 2 gives this process ElectrodeNumber plus the five shared electrical objects.
            submergedArcWeldingWithMultipleWireElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[2]));
            // Index 10, Drying.
            submergedArcWeldingWithMultipleWireElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[10]));
            // Index 11, SAWFlux.
            submergedArcWeldingWithMultipleWireElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[11]));
            // Process 123 is the seventh process appended.
            metadata.WeldingProcessMetadatas.Add(submergedArcWeldingWithMultipleWireElectrodeMetadata);

            // 124 uses the same groups as 121.
            WeldingProcessMetadata submergedArcWeldingWithMetallicPowderAdditionMetadata = new WeldingProcessMetadata
                                                                                               {
                                                                                                   Number = "124",
                                                                                                   Name =
                                                                                                       "SubmergedArcWeldingWithMetallicPowderAddition",
                                                                                                   ShortName =
                                                                                                       "SAWMetalPowder",
                                                                                                   HeatInputFormula =
                                                                                                       "k*U*I/(v*1000)"
                                                                                               };
            // Direct FillerMetal Add.
            submergedArcWeldingWithMetallicPowderAdditionMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            submergedArcWeldingWithMetallicPowderAdditionMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            submergedArcWeldingWithMetallicPowderAdditionMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 10.
            submergedArcWeldingWithMetallicPowderAdditionMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[10]));
            // Index 11.
            submergedArcWeldingWithMetallicPowderAdditionMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[11]));
            // Process 124 is the eighth process appended.
            metadata.WeldingProcessMetadatas.Add(submergedArcWeldingWithMetallicPowderAdditionMetadata);

            // 125 is the last 12x process and has the same group pattern as 121.
            WeldingProcessMetadata submergedArcWeldingWithTubularCoredWireMetadata = new WeldingProcessMetadata
                                                                                         {
                                                                                             Number = "125",
                                                                                             Name =
                                                                                                 "SubmergedArcWeldingWithTubularCoredWire",
                                                                                             ShortName =
                                                                                                 "SAWFluxCored",
                                                                                             HeatInputFormula =
                                                                                                 "k*U*I/(v*1000)"
                                                                                         };
            // Direct FillerMetal Add.
            submergedArcWeldingWithTubularCoredWireMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            submergedArcWeldingWithTubularCoredWireMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            submergedArcWeldingWithTubularCoredWireMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 10.
            submergedArcWeldingWithTubularCoredWireMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[10]));
            // Index 11.
            submergedArcWeldingWithTubularCoredWireMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[11]));
            // Process 125 is the ninth process appended.
            metadata.WeldingProcessMetadatas.Add(submergedArcWeldingWithTubularCoredWireMetadata);

            // The MIG/MAG family (131, 135, 136, 137, 138) all use indexes 0, 1, 4, 5, 12 and 13.
            WeldingProcessMetadata metalInertGasWeldingMetadata = new WeldingProcessMetadata
                                                                      {
                                                                          Number = "131",
                                                                          Name = "MetalInertGasWelding",
                                                                          ShortName = "MIG",
                                                                          HeatInputFormula = "k*U*I/(v*1000)"
                                                                      };
            // The 13x processes also add group 0 directly before the references.
            metalInertGasWeldingMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            metalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1, single-electrode electrical.
            metalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4, ShieldingGas.
            metalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5, PurgingGas.
            metalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 12, MSGPulseParameters with its four relabelable slots.
            metalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[12]));
            // Index 13, GMAWParameters, whose first and last entries are objects shared with
            // groups 11 and 8.
            metalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[13]));
            // Process 131 is the tenth process appended, with six references.
            metadata.WeldingProcessMetadatas.Add(metalInertGasWeldingMetadata);

            // 135 repeats 131's six references. Only the identity fields differ.
            WeldingProcessMetadata metalActiveGasWeldingMetadata = new WeldingProcessMetadata
                                                                       {
                                                                           Number = "135",
                                                                           Name = "MetalActiveGasWelding",
                                                                           ShortName = "MAG",
                                                                           HeatInputFormula = "k*U*I/(v*1000)"
                                                                       };
            // Direct FillerMetal Add.
            metalActiveGasWeldingMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            metalActiveGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            metalActiveGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            metalActiveGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            metalActiveGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 12.
            metalActiveGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[12]));
            // Index 13.
            metalActiveGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[13]));
            // Process 135 is the eleventh process appended.
            metadata.WeldingProcessMetadatas.Add(metalActiveGasWeldingMetadata);

            // 136 uses the same groups as 131.
            WeldingProcessMetadata tubularCoredWeldingWithActiveGasShieldMetadata = new WeldingProcessMetadata
                                                                                        {
                                                                                            Number = "136",
                                                                                            Name =
                                                                                                "TubularCoredWeldingWithActiveGasShield",
                                                                                            ShortName =
                                                                                                "MAGFluxCored",
                                                                                            HeatInputFormula =
                                                                                                "k*U*I/(v*1000)"
                                                                                        };
            // Direct FillerMetal Add.
            tubularCoredWeldingWithActiveGasShieldMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            tubularCoredWeldingWithActiveGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            tubularCoredWeldingWithActiveGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            tubularCoredWeldingWithActiveGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            tubularCoredWeldingWithActiveGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 12.
            tubularCoredWeldingWithActiveGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[12]));
            // Index 13.
            tubularCoredWeldingWithActiveGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[13]));
            // Process 136 is the twelfth process appended.
            metadata.WeldingProcessMetadatas.Add(tubularCoredWeldingWithActiveGasShieldMetadata);

            // 137 uses the same groups as 131.
            WeldingProcessMetadata tubularCoredMetalArcWeldingWithInertGasShieldMetadata = new WeldingProcessMetadata
                                                                                               {
                                                                                                   Number = "137",
                                                                                                   Name =
                                                                                                       "TubularCoredMetalArcWeldingWithInertGasShield",
                                                                                                   ShortName =
                                                                                                       "MIGFluxCored",
                                                                                                   HeatInputFormula =
                                                                                                       "k*U*I/(v*1000)"
                                                                                               };
            // Direct FillerMetal Add.
            tubularCoredMetalArcWeldingWithInertGasShieldMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            tubularCoredMetalArcWeldingWithInertGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            tubularCoredMetalArcWeldingWithInertGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            tubularCoredMetalArcWeldingWithInertGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            tubularCoredMetalArcWeldingWithInertGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 12.
            tubularCoredMetalArcWeldingWithInertGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[12]));
            // Index 13.
            tubularCoredMetalArcWeldingWithInertGasShieldMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[13]));
            // Process 137 is the thirteenth process appended.
            metadata.WeldingProcessMetadatas.Add(tubularCoredMetalArcWeldingWithInertGasShieldMetadata);

            // 138 is the last 13x process, with the same groups as 131.
            WeldingProcessMetadata metalActiveGasWeldingWithMetalCoredElectrodeMetadata = new WeldingProcessMetadata
                                                                                              {
                                                                                                  Number = "138",
                                                                                                  Name =
                                                                                                      "MetalActiveGasWeldingWithMetalCoredElectrode",
                                                                                                  ShortName =
                                                                                                      "MAGMetalCored",
                                                                                                  HeatInputFormula =
                                                                                                      "k*U*I/(v*1000)"
                                                                                              };
            // Direct FillerMetal Add. It is the last process in this method to make one.
            metalActiveGasWeldingWithMetalCoredElectrodeMetadata.ParameterGroupMetadatas.Add(metadata.ParameterGroupMetadatas[0]);
            // Reference to group 0.
            metalActiveGasWeldingWithMetalCoredElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            metalActiveGasWeldingWithMetalCoredElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            metalActiveGasWeldingWithMetalCoredElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            metalActiveGasWeldingWithMetalCoredElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 12.
            metalActiveGasWeldingWithMetalCoredElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[12]));
            // Index 13.
            metalActiveGasWeldingWithMetalCoredElectrodeMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[13]));
            // Process 138 is the fourteenth process appended.
            metadata.WeldingProcessMetadatas.Add(metalActiveGasWeldingWithMetalCoredElectrodeMetadata);

            // The TIG family uses indexes 0, 1, 4, 5, 7, 8 and 9. It has no plasma gas at index 6.
            WeldingProcessMetadata tungstenInertGasWeldingMetadata = new WeldingProcessMetadata
                                                                         {
                                                                             Number = "141",
                                                                             Name = "TungstenInertGasWelding",
                                                                             ShortName = "TIG",
                                                                             HeatInputFormula =
                                                                                 "k*U*I/(v*1000)"
                                                                         };
            // Unlike the 12x and 13x processes, the TIG processes make no direct
            // ParameterGroupMetadatas Add. Group 0 comes only through this reference.
            tungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1, single-electrode electrical.
            tungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4, ShieldingGas.
            tungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5, PurgingGas.
            tungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 7, the current profile.
            tungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[7]));
            // Index 8, TungstenElectrode.
            tungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[8]));
            // Index 9, PulseParameters.
            tungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[9]));
            // Process 141 is the fifteenth process appended, with seven references.
            metadata.WeldingProcessMetadatas.Add(tungstenInertGasWeldingMetadata);

            // Autogenous TIG is the only arc process without index 0, FillerMetal.
            WeldingProcessMetadata autogenousTungstenInertGasWeldingMetadata = new WeldingProcessMetadata
                                                                                   {
                                                                                       Number = "142",
                                                                                       Name =
                                                                                           "AutogenousTungstenInertGasWelding",
                                                                                       ShortName =
                                                                                           "AutogenousTIG",
                                                                                       HeatInputFormula =
                                                                                           "k*U*I/(v*1000)"
                                                                                   };
            // The first reference is index 1, so this process has six references, one fewer than
            // 141.
            autogenousTungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            autogenousTungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            autogenousTungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 7.
            autogenousTungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            autogenousTungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            autogenousTungstenInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[9]));
            // Process 142 is the sixteenth process appended.
            metadata.WeldingProcessMetadatas.Add(autogenousTungstenInertGasWeldingMetadata);

            // 143 has the same seven references as 141. The line breaks below change only the
            // layout, not the calls.
            WeldingProcessMetadata tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata =
                new WeldingProcessMetadata
                    {
                        Number = "143",
                        Name =
                            "TungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRod",
                        ShortName =
                            "TIGTubularCored",
                        HeatInputFormula =
                            "k*U*I/(v*1000)"
                    };
            // Reference to group 0.
            tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata.ParameterGroupMetadataReferences.
                Add(
                    new ParameterGroupMetadataReference(
                        metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata.ParameterGroupMetadataReferences.
                Add(
                    new ParameterGroupMetadataReference(
                        metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata.ParameterGroupMetadataReferences.
                Add(
                    new ParameterGroupMetadataReference(
                        metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata.ParameterGroupMetadataReferences.
                Add(
                    new ParameterGroupMetadataReference(
                        metadata.ParameterGroupMetadatas[5]));
            // Index 7.
            tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata.ParameterGroupMetadataReferences.
                Add(
                    new ParameterGroupMetadataReference(
                        metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata.ParameterGroupMetadataReferences.
                Add(
                    new ParameterGroupMetadataReference(
                        metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata.ParameterGroupMetadataReferences.
                Add(
                    new ParameterGroupMetadataReference(
                        metadata.ParameterGroupMetadatas[9]));

            // Process 143 is the seventeenth process appended.
            metadata.WeldingProcessMetadatas.Add(
                tungstenInertGasWeldingWithTubularCoredFillerMaterialWireOrRodMetadata);

            // 145 has the same seven references as 141.
            WeldingProcessMetadata tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata =
                new WeldingProcessMetadata
                    {
                        Number = "145",
                        Name =
                            "TungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRod",
                        ShortName =
                            "TIGReducingGasSolidFiller",
                        HeatInputFormula =
                            "k*U*I/(v*1000)"
                    };
            // Reference to group 0.
            tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[5]));
            // Index 7.
            tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[9]));

            // Process 145 is the eighteenth process appended.
            metadata.WeldingProcessMetadatas.Add(
                tungstenInertGasWeldingUsingReducingGasAndSolidFillerMaterialWireOrRodMetadata);

            // 146 has the same seven references as 141.
            WeldingProcessMetadata tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata =
                new WeldingProcessMetadata
                    {
                        Number = "146",
                        Name =
                            "TungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRod",
                        ShortName =
                            "TIGReducingGasTubular",
                        HeatInputFormula =
                            "k*U*I/(v*1000)"
                    };
            // Reference to group 0.
            tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[5]));
            // Index 7.
            tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[9]));

            // Process 146 is the nineteenth process appended.
            metadata.WeldingProcessMetadatas.Add(
                tungstenInertGasWeldingUsingReducingGasAndTubularCoredFillerMaterialWireOrRodMetadata);

            // ShortName is as long as Name here. Any place that displays ShortName gets the full
            // text.
            WeldingProcessMetadata tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata
                = new WeldingProcessMetadata
                      {
                          Number = "147",
                          Name =
                              "TungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGas",
                          ShortName =
                              "TIGGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGas",
                          HeatInputFormula =
                              "k*U*I/(v*1000)"
                      };
            // 147 has the same seven references as 141.
            tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[5]));
            // Index 7.
            tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata.
                ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(
                    metadata.ParameterGroupMetadatas[9]));

            // Process 147 is the twentieth process appended and the last TIG process.
            metadata.WeldingProcessMetadatas.Add(
                tungstenInertGasWeldingGasShieldedArcWeldingWithNonConsumableTungstenElectrodeUsingActiveGasMetadata);

            // The 151 to 155 plasma processes match process 15 and use indexes 0, 1 and 4 to 9.
            WeldingProcessMetadata plasmaMetalInertGasWeldingMetadata = new WeldingProcessMetadata
                                                                            {
                                                                                Number = "151",
                                                                                Name =
                                                                                    "PlasmaMetalInertGasWelding",
                                                                                ShortName =
                                                                                    "PlasmaMIG",
                                                                                HeatInputFormula =
                                                                                    "k*U*I/(v*1000)"
                                                                            };
            // Reference to group 0, the first of eight, as for process 15.
            plasmaMetalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            plasmaMetalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            plasmaMetalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            plasmaMetalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 6, PlasmaGas, which the TIG processes do not have.
            plasmaMetalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[6]));
            // Index 7.
            plasmaMetalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            plasmaMetalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            plasmaMetalInertGasWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[9]));
            // Process 151 is the twenty-first process appended.
            metadata.WeldingProcessMetadatas.Add(plasmaMetalInertGasWeldingMetadata);

            // ShortName repeats Name in full here, as it does for 154 and 155.
            WeldingProcessMetadata plasmaWeldingWithTransferredArcMetadata = new WeldingProcessMetadata
                                                                                 {
                                                                                     Number = "153",
                                                                                     Name =
                                                                                         "PlasmaWeldingWithTransferredArc",
                                                                                     ShortName =
                                                                                         "PlasmaWeldingWithTransferredArc",
                                                                                     HeatInputFormula =
                                                                                         "k*U*I/(v*1000)"
                                                                                 };
            // Reference to group 0.
            plasmaWeldingWithTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            plasmaWeldingWithTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            plasmaWeldingWithTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            plasmaWeldingWithTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 6.
            plasmaWeldingWithTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[6]));
            // Index 7.
            plasmaWeldingWithTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            plasmaWeldingWithTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            plasmaWeldingWithTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[9]));
            // Process 153 is the twenty-second process appended.
            metadata.WeldingProcessMetadatas.Add(plasmaWeldingWithTransferredArcMetadata);

            // 154 has the same eight references as 15 and 151.
            WeldingProcessMetadata plasmaArcWeldingWithNonTransferredArcMetadata = new WeldingProcessMetadata
                                                                                       {
                                                                                           Number = "154",
                                                                                           Name =
                                                                                               "PlasmaArcWeldingWithNonTransferredArc",
                                                                                           ShortName =
                                                                                               "PlasmaArcWeldingWithNonTransferredArc",
                                                                                           HeatInputFormula =
                                                                                               "k*U*I/(v*1000)"
                                                                                       };
            // Reference to group 0.
            plasmaArcWeldingWithNonTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            plasmaArcWeldingWithNonTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            plasmaArcWeldingWithNonTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            plasmaArcWeldingWithNonTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 6.
            plasmaArcWeldingWithNonTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[6]));
            // Index 7.
            plasmaArcWeldingWithNonTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            plasmaArcWeldingWithNonTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            plasmaArcWeldingWithNonTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[9]));
            // Process 154 is the twenty-third process appended.
            metadata.WeldingProcessMetadatas.Add(plasmaArcWeldingWithNonTransferredArcMetadata);

            WeldingProcessMetadata plasmaArcWeldingWithSemiTransferredArcMetadata = new WeldingProcessMetadata
                                                                                        {
                                                                                            Number = "155",
                                                                                            Name =
                                                                                                "PlasmaArcWeldingWithSemiTransferredArc",
                                                                                            ShortName =
                                                                                                "PlasmaArcWeldingWithSemiTransferredArc",
                                                                                            HeatInputFormula =
                                                                                                "k*U*I/(v*1000)"
                                                                                        };
            // Reference to group 0, the first of eight.
            plasmaArcWeldingWithSemiTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 1.
            plasmaArcWeldingWithSemiTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[1]));
            // Index 4.
            plasmaArcWeldingWithSemiTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[4]));
            // Index 5.
            plasmaArcWeldingWithSemiTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[5]));
            // Index 6.
            plasmaArcWeldingWithSemiTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[6]));
            // Index 7.
            plasmaArcWeldingWithSemiTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[7]));
            // Index 8.
            plasmaArcWeldingWithSemiTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[8]));
            // Index 9.
            plasmaArcWeldingWithSemiTransferredArcMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[9]));
            // Process 155 is the twenty-fourth process appended and the last arc process.
            metadata.WeldingProcessMetadatas.Add(plasmaArcWeldingWithSemiTransferredArcMetadata);

            // The oxy-fuel processes set no HeatInputFormula and have no thermal efficiency entry.
            // They use only FillerMetal [0] and GasWelding [14].
            WeldingProcessMetadata oxyAcetyleneWeldingMetadata = new WeldingProcessMetadata
                                                                     {
                                                                         Number = "311",
                                                                         Name = "OxyAcetyleneWelding",
                                                                         ShortName = "Autogenous",
                                                                     };
            // Reference to group 0, the first of two.
            oxyAcetyleneWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 14 is the only group besides FillerMetal that this process refers to.
            oxyAcetyleneWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[14]));
            // Process 311 is the twenty-fifth process appended.
            metadata.WeldingProcessMetadatas.Add(oxyAcetyleneWeldingMetadata);

            // ShortName equals Name here, as for 313.
            WeldingProcessMetadata oxyPropaneWeldingMetadata = new WeldingProcessMetadata
                                                                   {
                                                                       Number = "312",
                                                                       Name = "OxyPropaneWelding",
                                                                       ShortName = "OxyPropaneWelding",
                                                                   };
            // Reference to group 0.
            oxyPropaneWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 14, GasWelding.
            oxyPropaneWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[14]));
            // Process 312 is the twenty-sixth process appended.
            metadata.WeldingProcessMetadatas.Add(oxyPropaneWeldingMetadata);

            // 313 has the same two references as 311 and 312.
            WeldingProcessMetadata oxyHydrogenWeldingMetadata = new WeldingProcessMetadata
                                                                    {
                                                                        Number = "313",
                                                                        Name = "OxyHydrogenWelding",
                                                                        ShortName = "OxyHydrogenWelding",
                                                                    };
            // Reference to group 0.
            oxyHydrogenWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[0]));
            // Index 14, GasWelding.
            oxyHydrogenWeldingMetadata.ParameterGroupMetadataReferences.Add(
                new ParameterGroupMetadataReference(metadata.ParameterGroupMetadatas[14]));
            // Process 313 is the twenty-seventh and last process appended. The loop below runs
            // only after this.
            metadata.WeldingProcessMetadatas.Add(oxyHydrogenWeldingMetadata);

            // Every process carries the heat input computed from its parameters (document
            // version 2.1.0 and later).
            foreach (var weldingProcessMetadata in metadata.WeldingProcessMetadatas)
            {
                // The initializer sets only Name, Type and ReadOnly, and a new instance is made on
                // each pass, so every process added above gets its own HeatInput object. A process
                // appended after this loop would have none.
                weldingProcessMetadata.ParameterMetadatas.Add(
                    new ParameterMetadata { Name = "HeatInput", Type = "String", ReadOnly = true });
            }

            #endregion welding processes



            // This runs only after every group and process exists, so that the references built
            // from list positions above can be resolved to the final objects.
            metadata.ConnectReferences();
            // This comes last, after references are connected. It fills the factory default values
            // into the connected graph, which includes the parameters shared across groups.
            metadata.ResetToFactoryDefaults();

            // The caller gets the graph only after ConnectReferences and ResetToFactoryDefaults
            // have both run.
            return metadata;
        }


    }
}
