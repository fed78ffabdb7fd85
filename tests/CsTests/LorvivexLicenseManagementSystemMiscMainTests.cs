/*
 * Tests the licence Misc library. It covers the machine id and the parameters it is built from,
 * SHA-512 and MD5 hex hashes, 3DES round trips, XML and binary serialization, and how a
 * LicenseFile picks a node for a program name, major version and product mode. Services are taken
 * from the MiscIoC Unity container, and the other classes are created directly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Lorvivex.LicenseManagementSystem.Misc;
using Lorvivex.LicenseManagementSystem.Misc.Main;
using Unity;
using Xunit;

namespace CsTests
{
    // The licence agent's Misc library (017): machine id, hashes, 3DES, serializer and the rules of
    // the licence file model.
    public class LorvivexLicenseManagementSystemMiscMainTests
    {
        [Fact]
        public void IdUniqueComputer_StableAndRebuiltFromItsParameters()
        {
            ISysInfoExtractor info = MiscIoC.Container.Resolve<ISysInfoExtractor>();
            string id = info.IdUniqueComputer();
            // The id is 128 lowercase hex digits, which is the length of a 512-bit digest written
            // in hex, and it is the same on every call.
            Assert.Matches("^[0-9a-f]{128}$", id);
            Assert.Equal(id, info.IdUniqueComputer());
            Dictionary<string, string> parameters = info.CreationParametersForIdUniqueComputer();
            Assert.Equal(7, parameters.Count);
            // Rebuilding the id from the InstallationDate parameter gives the same id, and any
            // other date changes it, so the date is one input of the id.
            Assert.Equal(id, info.IdUniqueComputer(parameters["InstallationDate"]));
            Assert.NotEqual(id, info.IdUniqueComputer("otra fecha"));
            Assert.Equal(Environment.MachineName, info.GetSysInfo(SysInfoEnum.NetBIOSName));
        }

        [Fact]
        public void HashCalculator_Sha512AndMd5Hex()
        {
            HashCalculator hash = new HashCalculator();
            // Both digests are lowercase hex: 128 characters for SHA-512 and 32 for MD5.
            Assert.Equal("ddaf35a193617abacc417349ae20413112e6fa4e89a97ea20a9eeee64b55d39a2192992a274fc1a836ba3c23a3feebbd454d4423643ce80e2a9ac94fa54ca49f", hash.CalculateStringHashSHA512("abc"));
            Assert.Equal("900150983cd24fb0d6963f7d28e17f72", hash.getMD5Hash("abc"));
        }

        [Fact]
        public void TripleDes_RoundTripWithTheAgentsKeyForm()
        {
            // The key is the first 24 hex characters of the MD5 of "clave" taken as UTF-8, giving
            // 24 bytes. The IV is 8 bytes, matching the 8-byte block.
            byte[] key = Encoding.UTF8.GetBytes(new HashCalculator().getMD5Hash("clave").Substring(0, 24));
            byte[] iv = { 8, 7, 6, 5, 4, 3, 2, 1 };
            byte[] data = Encoding.UTF8.GetBytes("<LicenseFile />");
            byte[] crypted = new TripleDes(key, iv).Encrypt(data);
            Assert.NotEqual(data, crypted);
            // The 15-byte input comes back as a whole number of 8-byte blocks.
            Assert.Equal(0, crypted.Length % 8);
            Assert.Equal(data, new TripleDes(key, iv).Decrypt(crypted));
            Encripter encripter = new Encripter();
            // Encripter uses its own key and IV, since none are passed to it.
            Assert.Equal(data, encripter.DecryptBytesArray(encripter.EncryptBytesArray(data)));
        }

        [Fact]
        public void Serializer_XmlAndBinaryRoundTrips()
        {
            ISerializer serializer = MiscIoC.Container.Resolve<ISerializer>();
            // The nested initializers assign into the existing RootNode and add to the existing
            // AdditionalData list. A LicenseFile must therefore create both when it is built, or
            // this line throws NullReferenceException.
            LicenseFile file = new LicenseFile { RootNode = { IdUnique = "pc", CreationFileDate = new DateTime(2024, 5, 1) } };
            file.DataNodes.Add(new LicenseDataNode { ProgramName = "DigiFactIn", MayorVersion = 1, CaducityDate = null, AdditionalData = { "MaxDocumentos#100" } });
            LicenseFile read = serializer.XMLDeSerializeFromBytes<LicenseFile>(serializer.XMLSerializeToByteArray(file));
            Assert.Equal(new DateTime(2024, 5, 1), read.RootNode.CreationFileDate);
            // A null nullable date survives the XML round trip as null.
            Assert.Null(read.DataNodes[0].CaducityDate);
            Assert.Equal("MaxDocumentos#100", read.DataNodes[0].AdditionalData.Single());

            DataClient client = serializer.BinaryDeserializeFromByteArray<DataClient>(serializer.BinarySerializeToByteArray(new DataClient { UserName = "u", Password = "p" }));
            Assert.Equal("p", client.Password);
        }

        [Fact]
        public void LicenseFile_RulesOfProgramVersionModeAndDates()
        {
            LicenseFile file = new LicenseFile { RootNode = { IdUnique = "pc" } };
            // Two nodes are set up. The first is mode 2 and expired yesterday. The second is mode
            // 3 and valid for five more days, but its update limit has already passed.
            file.DataNodes.Add(new LicenseDataNode { ProgramName = "DigiFactIn", MayorVersion = 1, IdProductMode = 2, ProductMode = "Standard", LicenseTypeName = "Final Cliente", CaducityDate = DateTime.Now.AddDays(-1) });
            file.DataNodes.Add(new LicenseDataNode { ProgramName = "DigiFactIn", MayorVersion = 1, IdProductMode = 3, ProductMode = "Pro", LicenseTypeName = "Demo Cliente", CaducityDate = DateTime.Now.AddDays(5), UpdateLimitDate = DateTime.Now.AddDays(-1) });

            Assert.True(file.CheckIdUnique("pc"));
            Assert.False(file.CheckIdUnique("otro"));
            // The program name is trimmed and matched ignoring case. Asking for mode 2 returns the
            // mode-3 Pro node, not the expired mode-2 one.
            Assert.Equal("Pro", file.CheckForExecuteVersion(" digifactin ", 1, 2).ProductMode);
            // Mode 4, major version 2, and a longer program name each give null. The name must
            // match whole, not as a prefix.
            Assert.Null(file.CheckForExecuteVersion("DigiFactIn", 1, 4));
            Assert.Null(file.CheckForExecuteVersion("DigiFactIn", 2, 1));
            Assert.Null(file.CheckForExecuteVersion("DigiFactIn Buscador", 1, 1));
            // The update check passes for mode 2 but fails for mode 3, whose node's update limit
            // was yesterday.
            Assert.True(file.ChekForUpdateVersion("DigiFactIn", 1, 2));
            Assert.False(file.ChekForUpdateVersion("DigiFactIn", 1, 3));
        }
    }
}
