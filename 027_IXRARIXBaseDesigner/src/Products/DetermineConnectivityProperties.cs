/*
 * Assigns connectivity settings to catalog products from their type, manufacturer and catalog
 * text. ForProduct calls the product's SetConnectivityProperties with a count and two flags,
 * chosen by prefix matching on the lowercased catalog, and sometimes marks the returned object
 * IsnLightAir. It then calls SetAdvConnectionProperties, which stores on the product's
 * ConnectivityProperties the per-wire rule table that GetAdvConnectionProperties builds. That
 * table comes from one of four catalog matchers, picked by manufacturer. Each matcher is an
 * ordered chain of prefix tests where the first match wins, so a longer prefix must stay above any
 * shorter one it extends; an unmatched catalog gives a null table.
 */
using System.Collections.Generic;

namespace IXRARIX.BaseDesigner.Products
{
    public static class DetermineConnectivityProperties
    {
        /// <summary>
        /// Sets the connectivity types and wire connection rules based on the given product
        /// </summary>
        /// <param name="product"></param>
        public static void ForProduct(Information.Product product)
        {
            // Only Device and Luminaire products get SetConnectivityProperties here. Any other
            // type goes straight to SetAdvConnectionProperties, which changes nothing unless the
            // product already carries ConnectivityProperties.
            if (product.Type == Information.Product.ObjectType.Device)
            {
                if (product.Manufacturer != null)
                {
                    // Manufacturer and catalog are compared lowercased, so "nLight" and "NLIGHT"
                    // both take this branch.
                    if (product.Manufacturer.ToLowerInvariant() == "sensor switch" || product.Manufacturer.ToLowerInvariant() == "nlight")
                    {
                        if (product.Catalog != null)
                        {
                            string cat = product.Catalog.ToLowerInvariant();
                            // The specific prefixes must come before the "!n" test further down.
                            // For example "nbrg 8" gives a count of 7, "nethsw poe" 8, plain
                            // "nethsw" 5, "ngwy" 2 and "nadr" 1, each with both flags true.
                            if (cat.StartsWith("nbrg")) // nlight bridge
                            {
                                product.SetConnectivityProperties(7, true, true);
                            }
                            else if (cat.StartsWith("ngwy")) // nlight gateway
                            {
                                product.SetConnectivityProperties(2, true, true);
                            }
                            else if (cat.StartsWith("nethsw")) // netlink switch
                            {
                                if (cat.Contains("poe"))
                                {
                                    product.SetConnectivityProperties(8, true, true);
                                }
                                else
                                {
                                    product.SetConnectivityProperties(5, true, true);
                                }
                            }
                            else if (cat.StartsWith("necy")) // nlight network switch
                            {
                                // "necyd nltair" is tested inside the "necy" branch, ahead of its
                                // fallback of 3. It gets count 0 with the first flag false and the
                                // second true, and is marked IsnLightAir.
                                if (cat.StartsWith("necyd nltair"))
                                {
                                    ConnectivityProperties connect = product.SetConnectivityProperties(0, false, true);
                                    connect.IsnLightAir = true;
                                }
                                else
                                {
                                    product.SetConnectivityProperties(3, true, true);
                                }
                            }
                            else if (cat.StartsWith("nadr")) // nlight addressable device
                            {
                                product.SetConnectivityProperties(1, true, true);
                            }
                            else if (cat.StartsWith("rpodb"))
                            {
                                // The "rpodb", "rcm", "rpp" and "rio" prefixes take the same
                                // settings as "necyd nltair": count 0, first flag false, second
                                // true, IsnLightAir set. They sit above the "!n" test so it does
                                // not catch them.
                                ConnectivityProperties connect = product.SetConnectivityProperties(0, false, true);
                                connect.IsnLightAir = true;
                            }
                            else if (cat.StartsWith("rcm"))
                            {
                                ConnectivityProperties connect = product.SetConnectivityProperties(0, false, true);
                                connect.IsnLightAir = true;
                            }
                            else if (cat.StartsWith("rpp"))
                            {
                                ConnectivityProperties connect = product.SetConnectivityProperties(0, false, true);
                                connect.IsnLightAir = true;
                            }
                            else if (cat.StartsWith("rio"))
                            {
                                ConnectivityProperties connect = product.SetConnectivityProperties(0, false, true);
                                connect.IsnLightAir = true;
                            }
                            else if (!cat.StartsWith("n"))
                            {
                                // Among catalogs not starting with "n", only the "arp" family gets
                                // count 1 with the second flag true. Any other, for example
                                // "lvks", gets count 0 with both flags false.
                                if (cat.StartsWith("arp"))
                                {
                                    product.SetConnectivityProperties(1, false, true);
                                }
                                else
                                {
                                    product.SetConnectivityProperties(0, false, false);
                                }
                            }
                            else
                            {
                                // Remaining catalogs that start with "n", such as "npp16", get
                                // count 1 with the first flag false and the second true.
                                product.SetConnectivityProperties(1, false, true);
                            }
                        }
                        else
                        {
                            // A null catalog for these manufacturers gets the same settings as an
                            // unmatched "n" catalog.
                            product.SetConnectivityProperties(1, false, true);
                        }
                    }
                    else if (product.Manufacturer.ToLowerInvariant() == "fresco")
                    {
                        // Fresco and every other named manufacturer get the same settings, count 1
                        // with both flags false. A null manufacturer, in the else below, gets the
                        // second flag true instead.
                        product.SetConnectivityProperties(1, false, false);
                    }
                    else
                    {
                        product.SetConnectivityProperties(1, false, false);
                    }
                }
                else
                {
                    product.SetConnectivityProperties(1, false, true);
                }
            }
            else if (product.Type == Information.Product.ObjectType.Luminaire)
            {
                // Every luminaire gets count 1 with the second flag true. A catalog ending in
                // "res7n" in any case is also marked IsnLightAir.
                ConnectivityProperties con = product.SetConnectivityProperties(1, false, true);

                if (product.Catalog != null && product.Catalog.ToLowerInvariant().EndsWith("res7n"))
                {
                    con.IsnLightAir = true;
                }
            }

            // Runs for every product type after the settings above are set, so the rule table
            // lands on the ConnectivityProperties that SetConnectivityProperties just produced.
            SetAdvConnectionProperties(product);
        }

        /// <summary>
        /// gets the connection rules based off the catalog and manufacturer. This is used to determine connectivity and display connectivity error. Must use lowercase
        /// </summary>
        /// <param name="product"></param>
        /// <returns></returns>
        public static Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> GetAdvConnectionProperties(Information.Product product)
        {
            // Returns null for a null product, for a non-luminaire with an empty catalog or
            // manufacturer, and for a manufacturer outside the five names below.
            if (product != null)
            {
                // Luminaires are decided by type alone, before catalog and manufacturer are read.
                // Even one with no catalog gets a single CAT5 rule with count 1.
                if (product.Type == Information.Product.ObjectType.Luminaire)
                {
                    // By default, all luminaires have an elv connection on them to act as a link to other power devices
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) } };
                }
                if (!string.IsNullOrEmpty(product.Catalog) && !string.IsNullOrEmpty(product.Manufacturer))
                {
                    // The manufacturer is lowercased before the switch, so the case labels must be
                    // lowercase. "nlight" and "sensor switch" share the same matcher.
                    switch (product.Manufacturer.ToLowerInvariant())
                    {
                        case "nlight":
                            {
                                return SetnLightTypes(product);
                            }
                        case "sensor switch":
                            {
                                return SetnLightTypes(product);
                            }
                        case "synergy":
                            {
                                return SetSynergyTypes(product);
                            }
                        case "fresco":
                            {
                                return SetFrescoTypes(product);
                            }
                        case "lighting controls & design":
                            {
                                return SetLCDTypes(product);
                            }
                        default:
                            {
                                break;
                            }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Sets the advanced connection property based on the product
        /// </summary>
        /// <param name="product"></param>
        public static void SetAdvConnectionProperties(Information.Product product)
        {
            // Overwrites any rule table already on the property, with null when no rules match.
            // Does nothing for a null product or for one without ConnectivityProperties.
            if (product != null)
            {
                ConnectivityProperties prop = product.GetProperty<Products.ConnectivityProperties>();
                if (prop != null)
                {
                    prop.WireConnectionRules = GetAdvConnectionProperties(product);
                }
            }
        }

        /// <summary>
        /// Gets the connection rules for nlight
        /// </summary>
        /// <param name="prd"></param>
        /// <returns></returns>
        private static Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> SetnLightTypes(Information.Product prd)
        {
            // The catalog is non-empty here because GetAdvConnectionProperties checks it before
            // dispatching.
            string cat = prd.Catalog.ToLowerInvariant();
            if (cat.StartsWith("nbrg")) // nlight bridge
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(7) } };
            }
            else if (cat.StartsWith("nethsw")) // netlink switch
            {
                if (cat.Contains("poe"))
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(8) } };
                }
                else
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(5) } };
                }
            }
            else if (cat.StartsWith("ngwy gfx")) // nlight gateway
            {
                // "ngwy gfx" must precede the plain "ngwy" test. It gets a CAT5 count of 0, while
                // other gateways get 3.
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                {
                   { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(0) }
                };
            }
            else if (cat.StartsWith("ngwy")) // nlight gateway
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(3) } };
            }
            else if (cat.StartsWith("necy")) // nlight network switch
            {
                // "necyd nltair" gets only a USB rule with count 1. Other "necy" catalogs get CAT5
                // 3 plus USB 0.
                if (cat.StartsWith("necyd nltair"))
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                    {
                       { WireConnectionRule.ConnectionWire.USB, new WireConnectionRule(1) }
                    };
                }
                else
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                    {
                       { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(3) }, { WireConnectionRule.ConnectionWire.USB, new WireConnectionRule(0) }
                    };
                }
            }
            else if (cat.StartsWith("npp16") || cat.StartsWith("nsp5 pcd"))
            {
                // This test and the "nio 1s" one must stay above the "n" catch-all, which would
                // give them a lone CAT5 rule. Here "npp16" and "nsp5 pcd" get CAT5 1 plus
                // LineVoltage 1.
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                {
                   { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.LineVoltage, new WireConnectionRule(1) }
                };
            }
            else if (cat.StartsWith("pp16 shunt"))
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.LineVoltage, new WireConnectionRule(0) } };
            }
            else if (cat.StartsWith("nio 1s"))
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                {
                   { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(1) }
                };
            }
            else if (cat.StartsWith("arpa") || cat.StartsWith("lsa aps"))
            {
                // "arpa" and "lsa aps" must precede "arp", since "arpa..." also starts with "arp".
                // They get a single LowVoltage rule of 0.
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(0) } };
            }
            else if (cat.StartsWith("arp")) // nlight power pack
            {
                // Within "arp", the first matching "intencNN" substring sets the LowVoltage count:
                // 16 gives 3, 32 gives 7, 48 gives 11, and none gives 1. CAT5 is 1 in every case.
                // For example "arp intenc32" yields CAT5 1 and LowVoltage 7.
                if (cat.Contains("intenc16"))
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                    {
                     { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(3) }
                    };
                }
                else if (cat.Contains("intenc32"))
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                    {
                     { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(7) }
                    };
                }
                else if (cat.Contains("intenc48"))
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                    {
                     { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(11) }
                    };
                }
                else
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                    {
                     { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(1) }
                    };
                }

            }
            else if (cat.StartsWith("n")) // nlight engine
            {
                // Catch-all for any "n" catalog not matched above, such as "nadr", giving a single
                // CAT5 rule of 1.
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) } };
            }
            else if (cat.StartsWith("r")) // ruuvi
            {
                // Only "rcm" and "rpp" get rules here. Other "r" catalogs such as "rpodb" or "rio"
                // fall through to null.
                if (cat.StartsWith("rcm"))
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(0) } };
                }
                if (cat.StartsWith("rpp"))
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(0) } };
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the connection rules for Fresco
        /// </summary>
        /// <param name="prd"></param>
        /// <returns></returns>
        private static Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> SetFrescoTypes(Information.Product prd)
        {
            // Besides building the table, this matcher writes IsnLight on the product's
            // ConnectivityProperties. It reads that property without a null check, so the product
            // must already carry it when this runs.
            string cat = prd.Catalog.ToLowerInvariant();
            if (cat.StartsWith("fcs 7tsn") || cat.StartsWith("fcs wm 7tsn"))
            {
                ConnectivityProperties con = prd.GetProperty<ConnectivityProperties>();
                // The "fcs 7tsn x " prefix, with its trailing space, must be tested before plain
                // "fcs 7tsn", which it extends. It adds a DMX rule of 1 to the CAT5 and A4 rules
                // of 1.
                if (cat.StartsWith("fcs 7tsn x "))
                {
                    con.IsnLight = true;
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                    {
                        { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.A4, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.DMX, new WireConnectionRule(1) }
                    };
                }
                if (cat.StartsWith("fcs 7tsn"))
                {
                    con.IsnLight = true;
                    // fresco switch uses CAT5 and is setup for a4
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(1) }, { WireConnectionRule.ConnectionWire.A4, new WireConnectionRule(1) } };
                }
                else if (cat.StartsWith("fcs wm 7tsn"))
                {
                    // The "fcs wm 7tsn" catalog clears IsnLight and gets CAT5 0, LowVoltage 2 and
                    // DMX 2.
                    con.IsnLight = false;
                    // wall switch must have elv AND CAT
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>
                    {
                        { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(0) }, { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(2) }, { WireConnectionRule.ConnectionWire.DMX, new WireConnectionRule(2) }
                    };
                }
            }
            else
            {
                // Catalogs outside the two switch families leave IsnLight untouched. "fcs avi" and
                // "fcs rb" get A4 1, "lmp" and "easyl" get DMX 1, and anything else gets null.
                if (cat.StartsWith("fcs avi"))
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.A4, new WireConnectionRule(1) } };
                }
                if (cat.StartsWith("lmp"))
                {
                    // Requires DMX Connection 

                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.DMX, new WireConnectionRule(1) } };
                }
                if (cat.StartsWith("fcs rb")) // Reflexblock
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.A4, new WireConnectionRule(1) } };
                }
                if (cat.StartsWith("easyl")) // easyLight
                {
                    return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> { { WireConnectionRule.ConnectionWire.DMX, new WireConnectionRule(1) } };
                }
            }

            return null;
        }
        /// <summary>
        /// Gets the connection rules for Synergy Lighting Controls
        /// </summary>
        /// <param name="prd"></param>
        /// <returns></returns>
        private static Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> SetSynergyTypes(Information.Product prd)
        {
            // Only "lvks" and "sya ir" catalogs get rules, each a single LowVoltage rule of 0;
            // every other catalog here returns null.
            string cat = prd.Catalog.ToLowerInvariant();
            if (cat.StartsWith("lvks"))
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>()
                {
                    { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(0) }
                };
            }
            else if (cat.StartsWith("sya ir"))
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>()
                {
                    { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(0) }
                };
            }

            return null;
        }
        /// <summary>
        /// Gets the connection rules for Lighting Control Design, not LightOn. Difference is not taken into account
        /// </summary>
        /// <param name="prd"></param>
        /// <returns></returns>
        private static Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule> SetLCDTypes(Information.Product prd)
        {
            // Four prefixes each map to one rule with count 0: "pcell 3wi" and "xpa siac lw" to
            // LowVoltage, "gr2001 emshunt" to LineVoltage and "xpa brg" to CAT5. Any other catalog
            // returns null.
            string cat = prd.Catalog.ToLowerInvariant();
            if (cat.StartsWith("pcell 3wi"))
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>()
                {
                    { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(0) }
                };
            }
            else if (cat.StartsWith("gr2001 emshunt"))
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>()
                {
                    { WireConnectionRule.ConnectionWire.LineVoltage, new WireConnectionRule(0) }
                };
            }
            else if (cat.StartsWith("xpa brg"))
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>()
                {
                    { WireConnectionRule.ConnectionWire.CAT5, new WireConnectionRule(0) }
                };
            }
            else if (cat.StartsWith("xpa siac lw"))
            {
                return new Dictionary<WireConnectionRule.ConnectionWire, WireConnectionRule>()
                {
                    { WireConnectionRule.ConnectionWire.LowVoltage, new WireConnectionRule(0) }
                };
            }
            return null;
        }
    }
}
