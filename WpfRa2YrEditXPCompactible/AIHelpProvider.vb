''' <summary>
''' ai文件中各节所用键的帮助。一张表是每个键的说明，另一张是值的类型；GetHelpText把两张表交给
''' GetHelpTextWithUsage。键按原样查找。
''' </summary>
Public Class AIHelpProvider
    Inherits HelpDataProvider
    Implements IHelpProvider

    ''' <summary>
    ''' Both tables hold the same 32 keys in the same order, so a key added to one belongs in the
    ''' other too, or it gets a description without a type or the reverse. A repeated key in either
    ''' initializer throws when the provider is constructed. LooseRecruit and
    ''' AreTeamMembersRecruitable share one description.
    ''' </summary>
    Private AIHelp As New Generic.Dictionary(Of String, String) From {
        {"Name", "名字，只在编辑时用来区分"},
        {"Group", "分组，-1为不分组"},
        {"Script", "小队执行的脚本，必须是ScriptTypes中注册的ID"},
        {"TaskForce", "小队的成员组成，必须是TaskForces中注册的ID"},
        {"Priority", "小队的优先级，越大越优先建造"},
        {"Max", "同时存在的这种小队的最大数量"},
        {"TechLevel", "建造小队所需的科技等级"},
        {"House", "小队所属的国家"},
        {"VeteranLevel", "小队成员的初始等级，1为新兵，2为老兵，3为精英"},
        {"Aggressive", "小队会主动攻击遇到的敌人"},
        {"Autocreate", "电脑会自动建造这个小队"},
        {"Prebuild", "电脑会预先建造小队的成员"},
        {"Reinforce", "小队成员损失后会补充"},
        {"Recruiter", "小队会招募空闲的单位"},
        {"LooseRecruit", "小队的成员可以被其他小队招募"},
        {"AreTeamMembersRecruitable", "小队的成员可以被其他小队招募"},
        {"Full", "小队满员后才行动"},
        {"Whiner", "小队被打散时会请求援助"},
        {"Suicide", "小队成员会一直战斗到死"},
        {"Annoyance", "小队会骚扰敌人"},
        {"GuardSlower", "小队守卫时移动较慢"},
        {"Loadable", "小队成员可以装进运输工具"},
        {"Droppod", "小队用空投舱投放"},
        {"UseTransportOrigin", "小队从运输工具的出发点出现"},
        {"OnTransOnly", "小队只在运输工具中行动"},
        {"AvoidThreats", "小队会避开威胁"},
        {"IonImmune", "小队不受离子风暴影响"},
        {"TransportsReturnOnUnload", "运输工具卸下成员后返回"},
        {"IsBaseDefense", "小队是基地防御部队"},
        {"OnlyTargetHouseEnemy", "小队只攻击所属国家的敌人"},
        {"Waypoint", "小队的集结路径点"},
        {"MindControlDecision", "小队控制敌方单位后的处理方式"}
    }

    ''' <summary>
    ''' Script and TaskForce are typed ClassID, and these are the two keys whose values AIAnalizer
    ''' checks against the IDs registered in ScriptTypes and TaskForces. Flag keys are Boolean,
    ''' counts, levels and Group are Integer, and Name, House and Waypoint are plain String.
    ''' </summary>
    Private AITypes As New Generic.Dictionary(Of String, String) From {
        {"Name", "String"},
        {"Group", "Integer"},
        {"Script", "ClassID"},
        {"TaskForce", "ClassID"},
        {"Priority", "Integer"},
        {"Max", "Integer"},
        {"TechLevel", "Integer"},
        {"House", "String"},
        {"VeteranLevel", "Integer"},
        {"Aggressive", "Boolean"},
        {"Autocreate", "Boolean"},
        {"Prebuild", "Boolean"},
        {"Reinforce", "Boolean"},
        {"Recruiter", "Boolean"},
        {"LooseRecruit", "Boolean"},
        {"AreTeamMembersRecruitable", "Boolean"},
        {"Full", "Boolean"},
        {"Whiner", "Boolean"},
        {"Suicide", "Boolean"},
        {"Annoyance", "Boolean"},
        {"GuardSlower", "Boolean"},
        {"Loadable", "Boolean"},
        {"Droppod", "Boolean"},
        {"UseTransportOrigin", "Boolean"},
        {"OnTransOnly", "Boolean"},
        {"AvoidThreats", "Boolean"},
        {"IonImmune", "Boolean"},
        {"TransportsReturnOnUnload", "Boolean"},
        {"IsBaseDefense", "Boolean"},
        {"OnlyTargetHouseEnemy", "Boolean"},
        {"Waypoint", "String"},
        {"MindControlDecision", "Integer"}
    }

    ''' <summary>
    ''' code is passed on unchanged together with both tables, so what comes back for a key found in
    ''' neither table depends on GetHelpTextWithUsage. The tables are instance fields, so each
    ''' provider builds its own copies.
    ''' </summary>
    Public Function GetHelpText(code As String) As String Implements IHelpProvider.GetHelpText
        Return GetHelpTextWithUsage(code, AIHelp, AITypes)
    End Function
End Class
