Imports BrileVia.Lists

Partial Public Class Queries

#Region "Check tables"
    Partial Public Class CheckDB

        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Checks the messages table against this field list. Each field after GUID names the
            ''' column it follows, so the list also fixes the column order: GUID, active,
            ''' messageType, LCID, messageId, messageXML, Deleted, RoboTimeStamp.
            ''' </summary>
            Private Shared Sub messages()
                Dim tableFields As New ArrayList
                ' GUID alone gets an empty name for the column it follows, so it heads the chain.
                ' It is also the only field given the extra False, "" and True arguments, and it
                ' is the key column in the layouts listed above these routines.
                tableFields.Add(New TableField("GUID", FieldTypes.varchar64, "", False, "", True))
                ' This field names "GUID" as the column it follows. Renaming or removing a column
                ' means changing the reference in the field after it as well.
                tableFields.Add(New TableField("active", FieldTypes.boolean, "GUID"))
                tableFields.Add(New TableField("messageType", FieldTypes.smallint, "active"))
                tableFields.Add(New TableField("LCID", FieldTypes.int, "messageType"))
                tableFields.Add(New TableField("messageId", FieldTypes.bigint, "LCID"))
                tableFields.Add(New TableField("messageXML", FieldTypes.longtext, "messageId"))

                tableFields.Add(New TableField("Deleted", FieldTypes.boolean, "messageXML"))
                ' RoboTimeStamp closes the chain after Deleted. Moving Deleted means updating this
                ' reference.
                tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, "Deleted", True))
                ' The whole list is built before this single call, so the field order in the list
                ' has to agree with the chain of column references.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), tableFields)
            End Sub

            'CREATE TABLE `ninja_params` (
            '  `GUID` varchar(64) NOT NULL DEFAULT '',
            '  `SchemeGUID` varchar(64) NOT NULL DEFAULT '',
            '  `active` tinyint(1) NOT NULL DEFAULT '0',
            '  `paramsType` bigint(20) NOT NULL DEFAULT '0',
            '  `lcid` int(11) NOT NULL DEFAULT '0',
            '  `messageType` smallint(6) NOT NULL DEFAULT '0',
            '  `params` longtext ,
            '  `Deleted` tinyint(1) NOT NULL DEFAULT '0',
            '  `RoboTimeStamp` timestamp NOT NULL DEFAULT '0000-00-00 00:00:00' ON UPDATE CURRENT_TIMESTAMP,
            '  PRIMARY KEY (`GUID`)
            ') ENGINE=InnoDB DEFAULT CHARSET=utf8$
            Private Shared Sub params()
                ' Checks the params table. SchemeGUID sits between GUID and active here, so the
                ' chain differs from the messages table even though most column names match.
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldTypes.varchar64, "", False, "", True))
                tableFields.Add(New TableField("SchemeGUID", FieldTypes.varchar64, "GUID"))
                tableFields.Add(New TableField("active", FieldTypes.boolean, "SchemeGUID"))
                tableFields.Add(New TableField("paramsType", FieldTypes.bigint, "active"))
                tableFields.Add(New TableField("lcid", FieldTypes.int, "paramsType"))
                tableFields.Add(New TableField("messageType", FieldTypes.smallint, "lcid"))
                tableFields.Add(New TableField("params", FieldTypes.longtext, "messageType"))

                ' Deleted follows params. A column added before Deleted needs this reference
                ' changed to that new column.
                tableFields.Add(New TableField("Deleted", FieldTypes.boolean, "params"))
                tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, "Deleted", True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), tableFields)
            End Sub

            'CREATE TABLE `ninja_poll_requests` (
            '  `LICID` int(11) NOT NULL AUTO_INCREMENT,
            '  `LCID` bigint(20) DEFAULT NULL,
            '  `SchemeGUID` varchar(64) NOT NULL DEFAULT '',
            '  `AccountGUID` varchar(64) NOT NULL DEFAULT '',
            '  `PollDate` datetime DEFAULT NULL,
            '  PRIMARY KEY (`LICID`)
            ') ENGINE=InnoDB DEFAULT CHARSET=utf8$
            Private Shared Sub poll_requests()
                ' Checks the poll_requests table. Here LICID, not GUID, heads the chain and takes
                ' the key arguments. This table has no Deleted or RoboTimeStamp column.
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("LICID", FieldTypes.varchar255, "", False, "", True))
                tableFields.Add(New TableField("LCID", FieldTypes.bigint, "LICID"))
                tableFields.Add(New TableField("SchemeGUID", FieldTypes.varchar64, "LCID"))
                tableFields.Add(New TableField("AccountGUID", FieldTypes.varchar64, "SchemeGUID"))
                tableFields.Add(New TableField("PollDate", FieldTypes.datetime, "AccountGUID"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), tableFields)
            End Sub

            'CREATE TABLE `ninja_poll_reload` (
            '  `GUID` varchar(64) NOT NULL DEFAULT '',
            '  `SchemeGUID` varchar(64) NOT NULL DEFAULT '',
            '  `PollActionID` varchar(64) NOT NULL DEFAULT '',
            '  `AccountGUID` varchar(64) NOT NULL DEFAULT '',
            '  `PollDateLimit` datetime DEFAULT NULL,
            '  PRIMARY KEY (`GUID`)
            ') ENGINE=InnoDB DEFAULT CHARSET=utf8
            Private Shared Sub poll_reload()
                ' Checks the poll_reload table. The chain runs GUID, SchemeGUID, PollActionID,
                ' AccountGUID, PollDateLimit.
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldTypes.varchar64, "", False, "", True))
                tableFields.Add(New TableField("SchemeGUID", FieldTypes.varchar64, "GUID"))
                tableFields.Add(New TableField("PollActionID", FieldTypes.varchar64, "SchemeGUID"))
                tableFields.Add(New TableField("AccountGUID", FieldTypes.varchar64, "PollActionID"))
                tableFields.Add(New TableField("PollDateLimit", FieldTypes.datetime, "AccountGUID"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), tableFields)
            End Sub

            'CREATE TABLE `ninja_poll_messages` (
            '  `GUID` varchar(64) NOT NULL DEFAULT '',
            '  `MessageEditorGUID` varchar(64) NOT NULL DEFAULT '',
            '  `SchemeGUID` varchar(64) NOT NULL DEFAULT '',
            '  `GroupGUID` varchar(64) NOT NULL DEFAULT '',
            '  `AccountGUID` varchar(64) NOT NULL DEFAULT '',
            '  `PollMessageID` varchar(64) NOT NULL DEFAULT '',
            '  `MessageLevel` smallint(6) NOT NULL DEFAULT '0',
            '  `MessageDateLimit` datetime DEFAULT NULL,
            '  `CreatedDate` datetime DEFAULT NULL,
            '  PRIMARY KEY (`GUID`)
            ') ENGINE=InnoDB DEFAULT CHARSET=utf8
            Private Shared Sub poll_messages()
                ' Checks the poll_messages table. The nine columns run in a single chain from GUID
                ' to CreatedDate, so inserting one in the middle means updating the next field's
                ' reference.
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldTypes.varchar64, "", False, "", True))
                tableFields.Add(New TableField("MessageEditorGUID", FieldTypes.varchar64, "GUID"))
                tableFields.Add(New TableField("SchemeGUID", FieldTypes.varchar64, "MessageEditorGUID"))
                tableFields.Add(New TableField("GroupGUID", FieldTypes.varchar64, "SchemeGUID"))
                tableFields.Add(New TableField("AccountGUID", FieldTypes.varchar64, "GroupGUID"))
                tableFields.Add(New TableField("PollMessageID", FieldTypes.varchar64, "AccountGUID"))
                tableFields.Add(New TableField("MessageLevel", FieldTypes.smallint, "PollMessageID"))
                tableFields.Add(New TableField("MessageDateLimit", FieldTypes.datetime, "MessageLevel"))
                tableFields.Add(New TableField("CreatedDate", FieldTypes.datetime, "MessageDateLimit"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), tableFields)
            End Sub

            'CREATE TABLE `ninja_poll_counter` (
            '  `GUID` varchar(64) NOT NULL DEFAULT '',
            '  `SchemeGUID` varchar(64) NOT NULL DEFAULT '',
            '  `PollCount` int(11) NOT NULL DEFAULT '0',
            '  `CreatedDate` datetime DEFAULT NULL,
            '  `RoboTimeStamp` timestamp NOT NULL DEFAULT '0000-00-00 00:00:00' ON UPDATE CURRENT_TIMESTAMP,
            '  PRIMARY KEY (`GUID`)
            ') ENGINE=InnoDB DEFAULT CHARSET=utf8
            Private Shared Sub poll_counter()
                ' Checks the poll_counter table.
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldTypes.varchar64, "", False, "", True))
                tableFields.Add(New TableField("SchemeGUID", FieldTypes.varchar64, "GUID"))
                ' PollCount is the only field in this file given an explicit default. It is passed
                ' as the string "0" through CStr(0), not as a number.
                tableFields.Add(New TableField("PollCount", FieldTypes.bigint, "SchemeGUID", False, CStr(0)))
                tableFields.Add(New TableField("CreatedDate", FieldTypes.datetime, "PollCount"))
                ' Unlike the messages, params and schemes tables, RoboTimeStamp here is added
                ' without the trailing True argument.
                tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, "CreatedDate"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), tableFields)
            End Sub

            'CREATE TABLE `ninja_poll_incoming` (
            '  `GUID` varchar(64) NOT NULL DEFAULT '',
            '  `SchemeGUID` varchar(64) NOT NULL DEFAULT '',
            '  `LICID` int(11) NOT NULL DEFAULT '0',
            '  `CreatedDate` datetime DEFAULT NULL,
            '  `RoboTimeStamp` timestamp NOT NULL DEFAULT '0000-00-00 00:00:00' ON UPDATE CURRENT_TIMESTAMP,
            '  PRIMARY KEY (`GUID`)
            ')
            Private Shared Sub poll_incoming()
                ' Checks the poll_incoming table. LICID is a plain column here that follows
                ' SchemeGUID, while in poll_requests it heads the chain.
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldTypes.varchar64, "", False, "", True))
                tableFields.Add(New TableField("SchemeGUID", FieldTypes.varchar64, "GUID"))
                tableFields.Add(New TableField("LICID", FieldTypes.varchar255, "SchemeGUID"))
                tableFields.Add(New TableField("CreatedDate", FieldTypes.datetime, "LICID"))
                tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, "CreatedDate"))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_incoming), tableFields)
            End Sub

            'CREATE TABLE `ninja_schemes` (
            '  `GUID` varchar(64) NOT NULL DEFAULT '',
            '  `Description` varchar(255) DEFAULT NULL,
            '  `active` tinyint(1) NOT NULL DEFAULT '0',
            '  `Log` tinyint(1) NOT NULL DEFAULT '0',
            '  `isBrande` tinyint(1) NOT NULL DEFAULT '0',
            '  `fetchUrlSequence` tinyint(1) NOT NULL DEFAULT '0',
            '  `phoneId` int(11) DEFAULT NULL,
            '  `disablePoll` tinyint(1) NOT NULL DEFAULT '0',
            '  `priorPoll` tinyint(1) NOT NULL DEFAULT '0',
            '  `pollTimer` int(11) NOT NULL DEFAULT '0',
            '  `pollIndex` smallint unsigned NOT NULL DEFAULT '0',
            '  `brandId` int(11) NOT NULL DEFAULT '0',
            '  `ACSActive` tinyint(1) NOT NULL DEFAULT '0',
            '  `ACSServer` longtext,
            '  `maxLicences` int(11) NOT NULL DEFAULT '0',
            '  `validUntil` datetime DEFAULT NULL,
            '  `forceDisplayName` tinyint(1) NOT NULL DEFAULT '0',
            '  `forceUsername` tinyint(1) NOT NULL DEFAULT '0',
            '  `forceAuthUsername` tinyint(1) NOT NULL DEFAULT '0',
            '  `forcePassword` tinyint(1) NOT NULL DEFAULT '0',
            '  `Deleted` tinyint(1) NOT NULL DEFAULT '0',
            '  `RoboTimeStamp` timestamp NOT NULL DEFAULT '0000-00-00 00:00:00' ON UPDATE CURRENT_TIMESTAMP,
            '  PRIMARY KEY (`GUID`)
            ') 

            Private Shared Sub schemes()
                ' Checks the schemes table, the longest chain in this file at twenty-one fields.
                ' Each field's reference must name the field listed just before it.
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldTypes.varchar64, "", False, "", True))
                tableFields.Add(New TableField("Description", FieldTypes.varchar255, "GUID"))
                tableFields.Add(New TableField("active", FieldTypes.boolean, "Description"))
                tableFields.Add(New TableField("isBrand", FieldTypes.boolean, "active"))
                ' This field names "isBrand" as the column it follows, so that spelling has to
                ' stay in step with the field above.
                tableFields.Add(New TableField("fetchUrlSequence", FieldTypes.smallint, "isBrand"))
                tableFields.Add(New TableField("phoneId", FieldTypes.varchar255, "fetchUrlSequence"))
                tableFields.Add(New TableField("disablePoll", FieldTypes.boolean, "phoneId"))
                tableFields.Add(New TableField("priorPoll", FieldTypes.boolean, "disablePoll"))
                tableFields.Add(New TableField("pollTimer", FieldTypes.bigint, "priorPoll"))
                tableFields.Add(New TableField("pollIndex", FieldTypes.smallint, "pollTimer"))
                tableFields.Add(New TableField("brandId", FieldTypes.bigint, "pollIndex"))
                tableFields.Add(New TableField("ACSActive", FieldTypes.boolean, "brandId"))
                tableFields.Add(New TableField("ACSServer", FieldTypes.longtext, "ACSActive"))
                tableFields.Add(New TableField("maxLicences", FieldTypes.bigint, "ACSServer"))
                tableFields.Add(New TableField("validUntil", FieldTypes.datetime, "maxLicences"))
                tableFields.Add(New TableField("forceDisplayName", FieldTypes.boolean, "validUntil"))
                tableFields.Add(New TableField("forceUsername", FieldTypes.boolean, "forceDisplayName"))
                tableFields.Add(New TableField("forceAuthUsername", FieldTypes.boolean, "forceUsername"))
                tableFields.Add(New TableField("forcePassword", FieldTypes.boolean, "forceAuthUsername"))
                tableFields.Add(New TableField("Deleted", FieldTypes.boolean, "forcePassword"))
                ' RoboTimeStamp follows Deleted, which in turn follows forcePassword. A new force
                ' flag added at the end means updating the Deleted reference.
                tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, "Deleted", True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), tableFields)
            End Sub

            'CREATE TABLE `ninja_db_logs` (
            '  `GUID` varchar(64) NOT NULL DEFAULT '',
            '  `agentGUID` varchar(64) DEFAULT NULL,
            '  `callerFunction` varchar(255) DEFAULT NULL,
            '  `dbTable` varchar(64) DEFAULT NULL,
            '  `sqlQuery` longtext,
            '  `CreatedDate` datetime DEFAULT NULL,
            '  `RoboTimeStamp` timestamp NOT NULL DEFAULT '0000-00-00 00:00:00' ON UPDATE CURRENT_TIMESTAMP,
            '  PRIMARY KEY (`GUID`)
            ') 

            Private Shared Sub db_logs()
                ' Checks the db_logs table.
                Dim tableFields As New ArrayList
                tableFields.Add(New TableField("GUID", FieldTypes.varchar64, "", False, "", True))
                ' From here on, no field names a column to follow, unlike every other table in
                ' this file. RoboTimeStamp below passes "" in that place.
                tableFields.Add(New TableField("agentGUID", FieldTypes.varchar64))
                tableFields.Add(New TableField("callerFunction", FieldTypes.varchar255))
                tableFields.Add(New TableField("dbTable", FieldTypes.varchar64))
                tableFields.Add(New TableField("sqlQuery", FieldTypes.longtext))
                tableFields.Add(New TableField("CreatedDate", FieldTypes.datetime))
                tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, "", True))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), tableFields)
            End Sub
        End Class
    End Class
#End Region

End Class
