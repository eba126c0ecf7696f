/*
 * Intermediate layer that waits two seconds after it enters, switches the design resolution for
 * intro or game, and then replaces the running scene. The target can be a ready scene or a layer.
 * In the layer case the scene is resolved only after the resolution change, using the layer's own
 * custom scene when it has one.
 */
using System;
using Cocos2D;

namespace Alien
{
    public class ResolutionTransitionLayer : IntroBase
    {
        #region Member
        private bool ForIntro { get; set; }
        private CCScene ToScene { get; set; }
        private CustomSceneLayer ToLayer { get; set; }
        #endregion

        #region OverrideMethod
        protected override bool OnAddSkipButtonLayer()
        {
            // No skip button is offered, so the wait cannot be cut short.
            return false;
        }
        #endregion
        #region Construction
        public ResolutionTransitionLayer(bool forIntro,CCScene toScene)
        {
            ForIntro = forIntro;
            ToScene = toScene;
        }
        public ResolutionTransitionLayer(bool forIntro, CustomSceneLayer toLayer)
        {
            ForIntro = forIntro;
            ToLayer = toLayer;
        }
        #endregion
        #region Methods

        public override void OnEnter()
        {
            base.OnEnter();
            Action<float> resolutionTransit = (dt) =>
                    {
                        ResolutionManager.SetDesignResolution(ForIntro);
                        ReplaceScene();
                    };

            ScheduleOnce(resolutionTransit,2f);
        }

        private void ReplaceScene()
        {
            // When the layer constructor was used, ToScene is null until this point, so the layer
            // is wrapped only after SetDesignResolution has run.
            if (ToScene == null)
            {
                ToScene = ToLayer.HasCustomScene ?
                ToLayer.CustomScene :
                SceneHelper.Create(ToLayer);
            }

            CCDirector.SharedDirector.ReplaceScene(ToScene);
        }
        #endregion
    }
}
